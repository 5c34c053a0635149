/*
 * Wraps a late-bound list of view configurations, exposing Count and ViewConfig wrappers fetched
 * by position or by name. Construction registers the wrapper in ObjectRefList.Instance and gives
 * the object to a Finalizer, which Dispose and the destructor reach.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Reflection;

namespace evrilix.cRM.COM
{
	public class ListViewConfigs : IDisposable
	{
		private object listViewConfigs = null;
		private evrilix.cRM.COM.Finalizer finalizer;

		public ListViewConfigs(object listViewConfigs)
		{
			this.listViewConfigs = listViewConfigs;
			this.finalizer = new evrilix.cRM.COM.Finalizer(this.listViewConfigs);
			evrilix.cRM.COM.ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating ListViewConfigs!");
		}
		
		~ListViewConfigs()
		{
			Dispose();
		}

		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) ListViewConfigs!");
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}


		
		public bool IsNull()
		{
			return listViewConfigs == null;
		}

		public long Count 
		{
			get 
			{
				return Int64.Parse(listViewConfigs.GetType().InvokeMember("Count",  BindingFlags.GetProperty , null, listViewConfigs , null).ToString());
			}
		}

		public evrilix.cRM.COM.ViewConfig Item( int index )
		{
			// Unlike the long indexes in the sibling list wrappers, index here is an int, so it is
			// boxed as Int32 before being passed.
			object[] args = {index};
			object viewConfig;
			viewConfig = listViewConfigs.GetType().InvokeMember("Item",  BindingFlags.InvokeMethod , null, listViewConfigs , args);
			if (viewConfig != null)
			return new ViewConfig(viewConfig);
			return null;
		}

		public evrilix.cRM.COM.ViewConfig ItemByName( string viewName )
		{
			object[] args = {viewName};
			object viewConfig;
			// A null result from ItemByName gives null instead of a ViewConfig, so callers must
			// check the return value before using it.
			viewConfig = listViewConfigs.GetType().InvokeMember("ItemByName",  BindingFlags.InvokeMethod , null, listViewConfigs , args);
			if (viewConfig != null)
			return new ViewConfig(viewConfig);
			return null;
		}
	}
}
