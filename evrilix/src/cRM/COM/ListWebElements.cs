/*
 * Wraps a late-bound COM list of web elements and looks elements up by name through InvokeMember,
 * returning each hit in a new WebElement wrapper. The constructor has no null check; it hands the
 * object to a Finalizer and registers the wrapper in ObjectRefList.Instance.
 */
namespace evrilix.cRM.COM
{
	using System;
	using System.Diagnostics;
	using System.Reflection;
	
	using Microsoft.Win32;
	
	using evrilix.CSharpScript.Engine;
	
	#pragma warning disable 1591

	public class ListWebElements : IDisposable
	{
		private object listWebElements;
		private Finalizer finalizer;
		
		public ListWebElements(object listWebElements)
		{
			this.listWebElements = listWebElements;
			this.finalizer = new Finalizer(this.listWebElements);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating ListWebElements!");
		}
		
		~ListWebElements()
		{
			Dispose();
		}

		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) ListWebElements!");
			
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}

		public WebElement ItemByName(string webElementID)
		{
			object[] parameters = new object[] { webElementID };
			// With a null wrapped object, GetType here throws NullReferenceException, since the
			// constructor accepted the null.
			var result = listWebElements.GetType().InvokeMember("ItemByName", BindingFlags.InvokeMethod, null, listWebElements, parameters);
			WebElement returnValue = null;
			// A null result is returned as null and never passed to WebElement, whose constructor
			// does no null check of its own.
			if (result != null)
			{
				returnValue = new WebElement(result);
			}
			return returnValue;
		}
	}
	
	#pragma warning restore 1591
}
