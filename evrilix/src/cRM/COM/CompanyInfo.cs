/*
 * Wraps a late-bound company-information object and exposes its fields as read-only string
 * properties. The constructor stores the object, hands it to a Finalizer and registers the wrapper
 * in ObjectRefList.Instance; Dispose and the destructor both forward to that Finalizer. Every
 * getter looks up the member of the same name on the object's runtime type with Type.InvokeMember
 * and GetProperty, then turns the result into text with ToString, so each read is a fresh call on
 * the wrapped object.
 */
using System;
using System.Reflection;
using System.Windows.Forms;

namespace evrilix.cRM.COM
{
	public class CompanyInfo : IDisposable
	{
	    /// <summary>
	    /// Held as object so that all access goes through reflection; the constructor does not
	    /// check it, so it may be null, and IsNull reports that case.
	    /// </summary>
	    private object companyInfo = null;
	    private evrilix.cRM.COM.Finalizer finalizer;
				
		public CompanyInfo(object  companyInfo)
		{
			this.companyInfo = companyInfo;
			this.finalizer = new evrilix.cRM.COM.Finalizer(this.companyInfo);
			// Registration happens for every instance, including one built around null.
			evrilix.cRM.COM.ObjectRefList.Instance.Add(this);
			System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Creating CompanyInfo!");
		}
		
		/// <summary>
		/// The destructor reuses Dispose, so the Finalizer is reached whether or not callers
		/// dispose explicitly; Dispose keeps no flag of its own, so each call reaches
		/// finalizer.Dispose again.
		/// </summary>
		~CompanyInfo()
		{
			Dispose();
		}

		public void Dispose()
		{
			System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) CompanyInfo!");
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}


		/// <summary>
		/// Lets callers test for a wrapper built around null before reading properties, since every
		/// getter calls GetType on the wrapped object and throws NullReferenceException on null.
		/// </summary>
		public bool IsNull()
		{
			return companyInfo == null;
		}


		public string AccountNo 
		{
			get 
			{
				// Same pattern for every getter below: a null property value makes ToString throw
				// NullReferenceException, so the result is never null, and a non-string value such
				// as 12345 comes back as "12345".
				return companyInfo.GetType().InvokeMember("AccountNo",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Bank 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Bank",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string BankCode 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("BankCode",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string City 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("City",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Company 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Company",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Company2 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Company2",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Company3 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Company3",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Country 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Country",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Email 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Email",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Extra1 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Extra1",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Extra2 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Extra2",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Fax 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Fax",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string IBAN 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("IBAN",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Internet 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Internet",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Logo 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Logo",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Phone 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Phone",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string Street 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("Street",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string VatID 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("VatID",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}

		public string ZIP 
		{
			get 
			{
				return companyInfo.GetType().InvokeMember("ZIP",  BindingFlags.GetProperty , null, companyInfo , null).ToString();
			}
		}
	}
}
