/*
 * Wraps a late-bound COM SQL shell object, running raw commands and exposing the last error
 * through InvokeMember. The constructor rejects null, hands the object to a Finalizer and
 * registers the wrapper in ObjectRefList.Instance. LastError wraps each non-null result in a new
 * OLEError, and Dispose and the destructor both dispose the Finalizer.
 */
namespace evrilix.cRM.COM
{
	using System;
	using System.Diagnostics;
	using System.Reflection;
	
	using Microsoft.Win32;
	
	using evrilix.CSharpScript.Engine;

	#pragma warning disable 1591

	public class SQLShellApplication : IDisposable
	{
		private object sqlShell;
		private Finalizer finalizer;
		
		public SQLShellApplication(object sqlShell)
		{
			if (Object.Equals(sqlShell, null))
			{
				throw new System.ArgumentNullException("Unable to create COM-Instance of SQLShell");
			}
			
			this.sqlShell = sqlShell;
			this.finalizer = new Finalizer(sqlShell);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating SQLShellApplication!");
		}
		
		~SQLShellApplication()
		{
			Dispose();
		}
		
		/// <summary>
		/// Cleans up all references
		/// </summary>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) SQLShellApplication!");
			
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}
		
		public bool IsNull()
		{
			if (Object.Equals(this.sqlShell, null))
				return true;
			else
				return false;
		}
		
		public OLEError LastError
		{
			get
			{
				// A null LastError is returned as null. A non-null one is wrapped in a new
				// OLEError, which is registered again on each read.
				var result = sqlShell.GetType().InvokeMember("LastError", BindingFlags.GetProperty, null, sqlShell, null);
				if (result != null)
				{
					return new OLEError(result);
				}
				return null;
			}
		}

		public long ExecuteCommandRaw(string command)
		{
			object[] parameters = new object[] { command };
			// The command's result is read as text and parsed with long.Parse, so a null or
			// non-integer result throws.
			return long.Parse(sqlShell.GetType().InvokeMember("ExecuteCommandRaw", BindingFlags.InvokeMethod, null, sqlShell, parameters).ToString());
		}
	}
	
	#pragma warning restore 1591
}
