/*
 * Wraps the host application's late-bound COM object and forwards its properties and methods
 * through InvokeMember. Construction rejects null, hands the object to a Finalizer and registers
 * the wrapper in ObjectRefList.Instance. Dispose and the destructor both dispose that Finalizer.
 * The Mail getter builds a new Mail wrapper on each read, and the remaining members only pass
 * values to or from the COM object.
 */
namespace evrilix.cRM.COM
{
	using System;
	using System.Diagnostics;
	using System.Reflection;

	using Microsoft.Win32;

	using evrilix.CSharpScript.Engine;

	#pragma warning disable 1591

	public class HostAppApplication : IDisposable
	{
		private object hostApp;
		private Finalizer finalizer;

		public HostAppApplication(object hostApp)
		{
			if (Object.Equals(hostApp, null))
			{
				throw new System.ArgumentNullException("Unable to create COM-Instance of HostApp");
			}

			this.hostApp = hostApp;
			this.finalizer = new Finalizer(hostApp);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating HostAppApplication!");
		}

		~HostAppApplication()
		{
			Dispose();
		}

		/// <summary>
		/// Cleans up all references
		/// </summary>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) HostAppApplication!");

			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}

		public bool IsNull()
		{
			if (Object.Equals(this.hostApp, null))
				return true;
			else
				return false;
		}

		public Mail Mail
		{
			get
			{
				// Each read creates and registers a new Mail wrapper. If the COM property returns
				// null, the Mail constructor throws ArgumentNullException.
				return new Mail(hostApp.GetType().InvokeMember("Mail", BindingFlags.GetProperty, null, hostApp, null));
			}
		}

		public bool StopFurtherAction
		{
			get
			{
				// Parsed from text, so only "True" or "False", in any case, is accepted; any other
				// text throws FormatException.
				return bool.Parse(hostApp.GetType().InvokeMember("StopFurtherAction", BindingFlags.GetProperty, null, hostApp, null).ToString());
			}
			set
			{
				object[] parameters = new object[] { value };
				hostApp.GetType().InvokeMember("StopFurtherAction", BindingFlags.SetProperty, null, hostApp, parameters);
			}
		}

		public long Version
		{
			get
			{
				// Version is read as text and parsed with long.Parse, so a value that is not an
				// integer throws FormatException.
				return long.Parse(hostApp.GetType().InvokeMember("Version", BindingFlags.GetProperty, null, hostApp, null).ToString());
			}
		}

		public void AddProtocolEntry(string logEntry)
		{
			object[] parameters = new object[] { logEntry };
			hostApp.GetType().InvokeMember("AddProtocolEntry", BindingFlags.InvokeMethod, null, hostApp, parameters);
		}

		public void SetOutputString(string outputString)
		{
			object[] parameters = new object[] { outputString };
			hostApp.GetType().InvokeMember("SetOutputString", BindingFlags.InvokeMethod, null, hostApp, parameters);
		}

		public void SetOutputStringAppend(string outputString)
		{
			object[] parameters = new object[] { outputString };
			hostApp.GetType().InvokeMember("SetOutputStringAppend", BindingFlags.InvokeMethod, null, hostApp, parameters);
		}
	}

	#pragma warning restore 1591
}
