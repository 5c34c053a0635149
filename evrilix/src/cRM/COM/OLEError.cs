/*
 * Wraps a late-bound COM error object and reads its code, text and native code through
 * InvokeMember. The constructor has no null check; it hands the object to a Finalizer and
 * registers the wrapper in ObjectRefList.Instance. Dispose and the destructor both dispose that
 * Finalizer.
 */
namespace evrilix.cRM.COM
{
	using System;
	using System.Diagnostics;
	using System.Reflection;
	
	using Microsoft.Win32;
	
	using evrilix.CSharpScript.Engine;
	
	#pragma warning disable 1591
	
	public class OLEError : IDisposable
	{
		private object oleError;
		private Finalizer finalizer;
		
		public OLEError(object oleError)
		{
			this.oleError = oleError;
			this.finalizer = new Finalizer(this.oleError);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating OLEError!");
		}
		
		~OLEError()
		{
			Dispose();
		}
		
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) OLEError!");
			
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}
		
		public long ErrorCode
		{
			get
			{
				// Read as text and parsed with long.Parse. A null value throws
				// NullReferenceException, and non-integer text throws FormatException.
				return long.Parse(oleError.GetType().InvokeMember("ErrorCode", BindingFlags.GetProperty, null, oleError, null).ToString());
			}
		}
		
		public string ErrorText
		{
			get
			{
				return oleError.GetType().InvokeMember("ErrorText", BindingFlags.GetProperty, null, oleError, null).ToString();
			}
		}
		
		public long NativeErrorCode
		{
			get
			{
				// Parsed the same way as ErrorCode.
				return long.Parse(oleError.GetType().InvokeMember("NativeErrorCode", BindingFlags.GetProperty, null, oleError, null).ToString());
			}
		}
	}
	
	#pragma warning restore 1591
}
