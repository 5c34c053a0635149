/*
 * Wraps a late-bound container object, registering it like the other wrappers, and exposes only
 * its current record as a Record wrapper.
 */
using System;
using System.Reflection;

namespace evrilix.cRM.COM
{
    public class Container: IDisposable
    {
        private object container = null;
    	private evrilix.cRM.COM.Finalizer finalizer;
				
		public Container(object  container)
		{			
			this.container = container;
			this.finalizer = new evrilix.cRM.COM.Finalizer(this.container);
			evrilix.cRM.COM.ObjectRefList.Instance.Add(this);
			System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Creating Container!");
		}
		
		~Container()
		{
			Dispose();
		}

		public void Dispose()
		{
			System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Container!");
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}

        public evrilix.cRM.COM.Record CurrentRecord 
	    {
	        get 
		    {				
				object record;
				// Fetched with BindingFlags.InvokeMethod, so the member is called as a no-argument
				// method even though the wrapper exposes it as a property; a null result yields
				// null rather than an empty Record.
				record = container.GetType().InvokeMember("CurrentRecord",  BindingFlags.InvokeMethod , null, container , null);
				if (record != null)
			    return new Record(record);
				return null;
	        }
        }
    }
}
