/*
 * Wraps a late-bound COM web element, exposing its ID and the browser object behind it through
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

	public class WebElement : IDisposable
	{
		private object webElement;
		private Finalizer finalizer;
		
		public WebElement(object webElement)
		{
			this.webElement = webElement;
			this.finalizer = new Finalizer(this.webElement);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating WebElement!");
		}
		
		~WebElement()
		{
			Dispose();
		}
		
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) WebElement!");
			
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}
		
		public string ID
		{
			get
			{
				// ToString on a null ID value throws NullReferenceException.
				return webElement.GetType().InvokeMember("ID", BindingFlags.GetProperty, null, webElement, null).ToString();
			}
		}
		
		public SHDocVw.InternetExplorer IE()
		{
			var result = webElement.GetType().InvokeMember("IE", BindingFlags.InvokeMethod, null, webElement, null);
			SHDocVw.InternetExplorer returnValue = null;
			if (result != null)
			{
				// This is a cast to a COM interface, not a conversion. If the returned object does
				// not support SHDocVw.InternetExplorer, the cast throws InvalidCastException.
				returnValue = (SHDocVw.InternetExplorer)result;
			}
			return returnValue;
		}
	}
	
	#pragma warning restore 1591
}
