/*
 * Wraps a late-bound COM collection of attachments and exposes its count and indexed items through
 * InvokeMember. The constructor rejects null, gives the object to a Finalizer and registers the
 * wrapper in ObjectRefList.Instance. Items come back as new Attachment wrappers, which each
 * register themselves the same way.
 */
namespace evrilix.cRM.COM
{
	using System;
	using System.Diagnostics;
	using System.Reflection;

	using Microsoft.Win32;

	using evrilix.CSharpScript.Engine;

	#pragma warning disable 1591

	public class Attachments : IDisposable
	{
		private object attachments;
		private Finalizer finalizer;

		public Attachments(object attachments)
		{
			if (Object.Equals(attachments, null))
			{
				throw new System.ArgumentNullException("Unable to create COM-Instance of Attachments");
			}

			this.attachments = attachments;
			this.finalizer = new Finalizer(this.attachments);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating Attachments!");
		}

		~Attachments()
		{
			Dispose();
		}

		/// <summary>
		/// Cleans up all references
		/// </summary>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Attachments!");

			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}

		public bool IsNull()
		{
			if (Object.Equals(this.attachments, null))
				return true;
			else
				return false;
		}

		public int Count
		{
			get
			{
				// Count is read as text and parsed with int.Parse, so text that is not an integer,
				// or one outside the int range, throws.
				return int.Parse(attachments.GetType().InvokeMember("Count", BindingFlags.GetProperty, null, attachments, null).ToString());
			}
		}

		public Attachment Item(long index)
		{
			object[] parameters = new object[] { index };
			// Each call wraps the returned object in a new Attachment, so asking twice for the
			// same index yields two separate, separately registered wrappers. A null result is
			// returned as null rather than reaching the Attachment constructor, which would throw
			// ArgumentNullException.
			var result = attachments.GetType().InvokeMember("Item", BindingFlags.InvokeMethod, null, attachments, parameters);
			if (result != null)
			{
				return new Attachment(result);
			}
			return null;
		}
	}

	#pragma warning restore 1591
}
