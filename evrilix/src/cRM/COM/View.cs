/*
 * Wraps a late-bound view and forwards its properties and commands by member name through
 * Type.InvokeMember. Unlike the other wrappers, it refuses a null object in the constructor, so
 * IsNull on a constructed View returns false. Related objects come back wrapped as ViewConfig,
 * RecordSet or InputForm, or as null when the view returns null, and bool, int and long results
 * are parsed from the text of the returned value. Construction also hands the object to a
 * Finalizer and registers in ObjectRefList.Instance, and Dispose and the destructor forward to
 * that Finalizer.
 */
using System;
using System.Reflection;
using System.ComponentModel;

namespace evrilix.cRM.COM
{
	public class View : IDisposable
	{		 	
		private object view = null;
	    private evrilix.cRM.COM.Finalizer finalizer;

		public View(object view)
		{			
			// The check runs before the Finalizer is created and before registration. If it
			// throws, the destructor can still run on the half-built object, and the null check on
			// finalizer in Dispose keeps that case from failing.
			if (view == null)
				throw new ArgumentNullException("View is null");
			this.view = view;
			this.finalizer = new evrilix.cRM.COM.Finalizer(this.view);
			evrilix.cRM.COM.ObjectRefList.Instance.Add(this);
			System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Creating View!");
		}	
	
		~View()
		{
			Dispose();
		}

		public void Dispose()
		{
			System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) View!");
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}
		
		
		public bool IsNull()
		{
			return view == null;
		}

		public evrilix.cRM.COM.ViewConfig  Config
		{
			get 
			{
				object viewConfig;
				// Read with GetProperty, whereas the record-set members below are invoked as
				// methods.
				viewConfig = view.GetType().InvokeMember("Config",  BindingFlags.GetProperty , null, view , null);
					if (viewConfig != null)
				return new ViewConfig(viewConfig);
				return null;
			}
		}

		public evrilix.cRM.COM.RecordSet CurrentRecordSet
		{
			get 
			{
				object recordSet;
				recordSet = view.GetType().InvokeMember("CurrentRecordSet",  BindingFlags.InvokeMethod , null, view , null);
					if (recordSet != null)
				return new RecordSet(recordSet);
				return null;
			}
		}

		

		public evrilix.cRM.COM.RecordSet CurrentRecordSetCopy
		{
			get 
			{
				object recordSet;
				// Same call shape as CurrentRecordSet but a different member name; each read wraps
				// the returned object in a new RecordSet.
				recordSet = view.GetType().InvokeMember("CurrentRecordSetCopy",  BindingFlags.InvokeMethod , null, view , null);
					if (recordSet != null)
				return new RecordSet(recordSet);
				return null;
			}
		}
	
		public bool EditMode
		{
			get 
			{
				return Boolean.Parse(view.GetType().InvokeMember("EditMode",  BindingFlags.GetProperty , null, view , null).ToString());
			}

			set 
			{			    
				// The bool is boxed into a one-element argument array, which SetProperty passes as
				// the new value.
				object[] args = {value};
				view.GetType().InvokeMember("EditMode",  BindingFlags.SetProperty , null, view , args);
			}
		}

		public bool FilterActive 
		{
			get 
			{
				return Boolean.Parse(view.GetType().InvokeMember("FilterActive",  BindingFlags.GetProperty , null, view , null).ToString());
			}
		}

		public long FilterRecCount 
		{
			get 
			{
				return Int64.Parse(view.GetType().InvokeMember("FilterRecCount",  BindingFlags.GetProperty , null, view , null).ToString());
			}
		}

		public string Name 
		{
			get 
			{
				return  view.GetType().InvokeMember("Name",  BindingFlags.GetProperty , null, view , null).ToString();
			}
		}

		public long RecCount 
		{
			get 
			{
				return Int64.Parse(view.GetType().InvokeMember("RecCount",  BindingFlags.GetProperty , null, view , null).ToString());
			}
		}

		public string TagID 
		{
			get 
			{
				return view.GetType().InvokeMember("TagID",  BindingFlags.GetProperty , null, view , null).ToString();
			}
		
			set 
			{
				object[] args = {value};
				view.GetType().InvokeMember("TagID",  BindingFlags.SetProperty , null, view , args);
			}
		}
		
		public int ViewMode 
		{
			get 
			{
				// The member name passed is "Viewmode", which differs in case from this property's
				// name; the result is parsed from its text, so "2" gives 2.
				return int.Parse(view.GetType().InvokeMember("Viewmode",  BindingFlags.GetProperty , null, view , null).ToString());
			}

			set 
			{
				object[] args = {value};
				view.GetType().InvokeMember("Viewmode",  BindingFlags.SetProperty , null, view , args);
			}
		}	

		public bool Activate()
		{
			return Boolean.Parse(view.GetType().InvokeMember("Activate",  BindingFlags.InvokeMethod , null, view , null).ToString());
		}

		public void Close()
		{
			view.GetType().InvokeMember("Close",  BindingFlags.InvokeMethod , null, view , null);
		}

		public evrilix.cRM.COM.InputForm CurrentInputForm(long mode)
		{
			// mode is boxed as Int64; a null result yields null rather than an InputForm.
			object[] args = {mode};
				object inputForm;
				inputForm = view.GetType().InvokeMember("CurrentInputForm",  BindingFlags.InvokeMethod , null, view , args);
				if (inputForm != null)
			return new InputForm(inputForm);
			return null;
		}

		public string EditMailTemplate( string template )
		{
            object[] args = {template};
			return  view.GetType().InvokeMember("EditMailTemplate",  BindingFlags.InvokeMethod , null, view , args ).ToString();
		}

		public string EditReportTemplate( string template )
		{
			object[] args = {template};
			return  view.GetType().InvokeMember("EditReportTemplate",  BindingFlags.InvokeMethod , null, view , args).ToString();
		}		
		
		/// <summary>
		/// Browsable(false) hides the method from property grids and EditorBrowsableState.Never
		/// hides it from IntelliSense; it stays callable.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public bool FreezeListView(bool mode)
		{
			object[] args = {mode};
			return Boolean.Parse(view.GetType().InvokeMember("FreezeListView",  BindingFlags.InvokeMethod , null, view , args).ToString());
		}

		public bool InvokeMenu( long menuID, bool synchron )
		{
			// InvokeMember passes the arguments by position, so swapping menuID and synchron
			// changes what the view receives.
			object[] args = {menuID,synchron};
			return Boolean.Parse(view.GetType().InvokeMember("InvokeMenu",  BindingFlags.InvokeMethod , null, view , args).ToString());
		}

		public bool StartEditNew()
		{
			return Boolean.Parse(view.GetType().InvokeMember("StartEditNew",  BindingFlags.InvokeMethod , null, view , null).ToString());
		}

		public bool Update()
		{
			return Boolean.Parse(view.GetType().InvokeMember("Update",  BindingFlags.InvokeMethod , null, view , null).ToString());
		}
	}
}
