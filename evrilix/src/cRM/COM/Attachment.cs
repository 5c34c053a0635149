/*
 * Wraps a late-bound COM attachment object and reaches its Name property and SaveAs method through
 * reflection InvokeMember calls. The constructor rejects null, hands the COM object to a Finalizer
 * and registers the wrapper in ObjectRefList.Instance. Both Dispose and the destructor dispose
 * that Finalizer, so after an explicit Dispose the destructor disposes it again.
 */
namespace evrilix.cRM.COM
{
	using System;
	using System.Diagnostics;
	using System.Reflection;

	using Microsoft.Win32;

	using evrilix.CSharpScript.Engine;

	#pragma warning disable 1591

	public class Attachment : IDisposable
	{
		private object attachment;
		private Finalizer finalizer;

		public Attachment(object attachment)
		{
			if (Object.Equals(attachment, null))
			{
				throw new System.ArgumentNullException("Unable to create COM-Instance of Attachment");
			}

			this.attachment = attachment;
			this.finalizer = new Finalizer(this.attachment);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating Attachment!");
		}

		~Attachment()
		{
			Dispose();
		}

		/// <summary>
		/// Cleans up all references
		/// </summary>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Attachment!");

			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}

		public bool IsNull()
		{
			if (Object.Equals(this.attachment, null))
				return true;
			else
				return false;
		}

		public string Name
		{
			get
			{
				// Calling ToString on a null COM result throws NullReferenceException, so this
				// getter relies on the COM object returning a value.
				return attachment.GetType().InvokeMember("Name", BindingFlags.GetProperty, null, attachment, null).ToString();
			}
		}

		public bool SaveAs(string path)
		{
			object[] parameters = new object[] { path };
			// The COM result is turned into text and parsed. Only "True" or "False" text, in any
			// case, parses; any other text makes bool.Parse throw FormatException.
			return bool.Parse(attachment.GetType().InvokeMember("SaveAs", BindingFlags.InvokeMethod, null, attachment, parameters).ToString());
		}
	}

	#pragma warning restore 1591
}
