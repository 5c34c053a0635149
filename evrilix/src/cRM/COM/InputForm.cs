/*
 * Wraps a late-bound input form and forwards field reads, writes, focus and display calls to it by
 * member name with Type.InvokeMember. Construction stores the object, gives it to a Finalizer and
 * registers the wrapper in ObjectRefList.Instance; Dispose and the destructor forward to that
 * Finalizer. Collection members come back wrapped as ListContainers and ListWebElements, or as
 * null when the form returns null, and boolean results are obtained by parsing the text of the
 * returned value.
 */
using System;
using System.Diagnostics;
using System.Reflection;

namespace evrilix.cRM.COM
{
	public class InputForm : IDisposable
	{ 	
		private object inputForm = null;
        private evrilix.cRM.COM.Finalizer finalizer;
				
		public InputForm(object inputForm)
		{
			this.inputForm = inputForm;
			this.finalizer = new evrilix.cRM.COM.Finalizer(this.inputForm);
			evrilix.cRM.COM.ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating InputForm!");
		}	
	
		~InputForm()
		{
			Dispose();
		}

		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) InputForm!");
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}


		
		public evrilix.cRM.COM.ListContainers Containers 
		{
			get 
			{
				object containers;
				// Invoked as a no-argument method; a new ListContainers wrapper is created on
				// every read, and each one registers itself separately.
				containers = inputForm.GetType().InvokeMember("Containers",  BindingFlags.InvokeMethod , null, inputForm , null);
				if (containers != null)
				return new ListContainers(containers);
				return null;
			}
		}

		public evrilix.cRM.COM.ListWebElements WebElements 
		{
			get 
			{
				object webElements;
				webElements = inputForm.GetType().InvokeMember("WebElements",  BindingFlags.InvokeMethod , null, inputForm , null);
				if (webElements != null)
				return new ListWebElements(webElements);
				return null;
			}
		}

		public bool IsNull()
		{
			return inputForm == null;
		}

		/// <summary>
		/// Boolean.Parse accepts only text such as "True" or "False", ignoring case, so a returned
		/// value whose ToString gives anything else, such as "1", throws FormatException; the same
		/// holds for every bool method here.
		/// </summary>
		public bool ConvertToLatestVersion()
		{
			return Boolean.Parse(inputForm.GetType().InvokeMember("ConvertToLatestVersion",  BindingFlags.InvokeMethod , null, inputForm , null).ToString());
		}

		public string GetContentsByName( string name )
		{
			object[] args = {name};
			return  inputForm.GetType().InvokeMember("GetContentsByName",  BindingFlags.InvokeMethod , null, inputForm , args ).ToString();
		}

		/// <summary>
		/// Unlike GetContentsByName, the raw result is returned without ToString, so it may be null
		/// or of any type the form supplies.
		/// </summary>
		public object GetContentsValueByName( string fieldName )
		{
	        object[] args = {fieldName} ;		
	        return  inputForm.GetType().InvokeMember("GetContentsValueByName",  BindingFlags.InvokeMethod , null, inputForm , args );
		}

		public bool SetContentsByName( string name, string contents )
		{           
	        object[] args = {name,contents};
		    return Boolean.Parse(inputForm.GetType().InvokeMember("SetContentsByName",  BindingFlags.InvokeMethod , null, inputForm , args).ToString());
		}

		public bool SetContentsValueByName( string fieldName, string formula )
		{
			object[] args = {fieldName,formula};	
			return Boolean.Parse(inputForm.GetType().InvokeMember("SetContentsValueByName",  BindingFlags.InvokeMethod , null, inputForm , args).ToString());
		}

		public bool SetFocusToField( string fieldName, long selectText )
		{
			// selectText is boxed as Int64 in the argument array, so the form receives a 64-bit
			// integer.
			object[] args = {fieldName,selectText} ;
			return Boolean.Parse(inputForm.GetType().InvokeMember("SetFocusToField",  BindingFlags.InvokeMethod , null, inputForm , args).ToString());
		}

		public bool ShowField( string fieldName )
		{
			object[] args = {fieldName};
			return Boolean.Parse(inputForm.GetType().InvokeMember("ShowField",  BindingFlags.InvokeMethod , null, inputForm , args).ToString());   
		}

		public void UpdateAllContainers()
		{
			// Any return value from the form is discarded.
			inputForm.GetType().InvokeMember("UpdateAllContainers",  BindingFlags.InvokeMethod , null, inputForm , null);
		}
	}
}
