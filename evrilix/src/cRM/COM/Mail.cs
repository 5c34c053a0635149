/*
 * Wraps a late-bound COM mail object and exposes its text properties, attachments and actions
 * through InvokeMember. The constructor rejects null, hands the object to a Finalizer and
 * registers the wrapper in ObjectRefList.Instance; Dispose and the destructor both dispose that
 * Finalizer. Text getters return the COM value's ToString. Boolean actions parse the result text
 * with bool.Parse. Attachments returns a new Attachments wrapper on every read.
 */
namespace evrilix.cRM.COM
{
	using System;
	using System.Diagnostics;
	using System.Reflection;

	using Microsoft.Win32;

	using evrilix.CSharpScript.Engine;

	#pragma warning disable 1591

	public class Mail : IDisposable
	{
		private object mail;
		private Finalizer finalizer;

		public Mail(object mail)
		{
			if (Object.Equals(mail, null))
			{
				throw new System.ArgumentNullException("Unable to create COM-Instance of Mail");
			}

			this.mail = mail;
			this.finalizer = new Finalizer(this.mail);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating Mail!");
		}

		~Mail()
		{
			Dispose();
		}

		/// <summary>
		/// Cleans up all references
		/// </summary>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Mail!");

			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}

		public bool IsNull()
		{
			if (Object.Equals(this.mail, null))
				return true;
			else
				return false;
		}

		public Attachments Attachments
		{
			get
			{
				// Each read creates and registers a new Attachments wrapper. A null COM value
				// makes the Attachments constructor throw ArgumentNullException.
				return new Attachments(mail.GetType().InvokeMember("Attachments", BindingFlags.GetProperty, null, mail, null));
			}
		}

		public string BodyMessage
		{
			get
			{
				// ToString on a null property value throws NullReferenceException, so this and the
				// other text getters rely on the COM object returning a value.
				return mail.GetType().InvokeMember("BodyMessage", BindingFlags.GetProperty, null, mail, null).ToString();
			}
		}

		public string Recipients
		{
			get
			{
				return mail.GetType().InvokeMember("Recipients", BindingFlags.GetProperty, null, mail, null).ToString();
			}
		}

		public string SendDateTime
		{
			get
			{
				// Returned as the COM value's text, with no date parsing, so its format is
				// whatever that value's ToString produces.
				return mail.GetType().InvokeMember("SendDateTime", BindingFlags.GetProperty, null, mail, null).ToString();
			}
		}

		public string Sender
		{
			get
			{
				return mail.GetType().InvokeMember("Sender", BindingFlags.GetProperty, null, mail, null).ToString();
			}
		}

		public string SenderAddressResolved
		{
			get
			{
				return mail.GetType().InvokeMember("SenderAddressResolved", BindingFlags.GetProperty, null, mail, null).ToString();
			}
		}

		public string Subject
		{
			get
			{
				return mail.GetType().InvokeMember("Subject", BindingFlags.GetProperty, null, mail, null).ToString();
			}
		}

		public bool Delete()
		{
			// Only "True" or "False" result text, in any case, parses; anything else throws
			// FormatException.
			return bool.Parse(mail.GetType().InvokeMember("Delete", BindingFlags.InvokeMethod, null, mail, null).ToString());
		}

		public bool Forward()
		{
			// The three Forward overloads call the same COM method with zero, one or two
			// positional arguments. Any omitted parameters are left to the COM method's own
			// handling.
			return bool.Parse(mail.GetType().InvokeMember("Forward", BindingFlags.InvokeMethod, null, mail, null).ToString());
		}

		public bool Forward(string subject)
		{
			object[] parameters = new object[] { subject };
			return bool.Parse(mail.GetType().InvokeMember("Forward", BindingFlags.InvokeMethod, null, mail, parameters).ToString());
		}

		public bool Forward(string subject, string recipients)
		{
			object[] parameters = new object[] { subject, recipients};
			return bool.Parse(mail.GetType().InvokeMember("Forward", BindingFlags.InvokeMethod, null, mail, parameters).ToString());
		}

		public bool SaveAs(string path)
		{
			object[] parameters = new object[] { path };
			return bool.Parse(mail.GetType().InvokeMember("SaveAs", BindingFlags.InvokeMethod, null, mail, parameters).ToString());
		}

		public void SetMarkAsRead()
		{
			mail.GetType().InvokeMember("SetMarkAsRead", BindingFlags.InvokeMethod, null, mail, null);
		}
	}

	#pragma warning restore 1591
}
