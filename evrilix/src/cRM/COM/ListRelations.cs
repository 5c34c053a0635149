/*
 * Wraps a late-bound relation list, giving its Count as a long and its entries as Relation
 * wrappers looked up by index or by name. Like the other wrappers, it hands the object to a
 * Finalizer and registers itself in ObjectRefList.Instance on construction.
 */
using System;
using System.Diagnostics;
using System.Reflection;

namespace evrilix.cRM.COM
{
	public class ListRelations : IDisposable
	{
	    private object listRelations = null;
	    private evrilix.cRM.COM.Finalizer finalizer;

		public ListRelations(object listRelations)
		{
			this.listRelations = listRelations;
			this.finalizer = new evrilix.cRM.COM.Finalizer(this.listRelations);
			evrilix.cRM.COM.ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating ListRelations!");
		}
		
		~ListRelations()
		{
			Dispose();
		}

		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) ListRelations!");
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}
		
		
		public bool IsNull()
		{
			return listRelations == null;
		}	

		public long Count 
		{
			get 
			{
				// The count is read as a property and parsed from its text, so a value of 3
				// becomes "3" and then 3L; non-numeric text throws FormatException.
				return Int64.Parse(listRelations.GetType().InvokeMember("Count",  BindingFlags.GetProperty , null, listRelations , null).ToString());
			}
		}

		public evrilix.cRM.COM.Relation Item( long index )
		{
			object[] args = {index};
			object relation;
			// index travels boxed as Int64; a null entry gives null, not a wrapper whose IsNull is
			// true.
			relation = listRelations.GetType().InvokeMember("Item",  BindingFlags.InvokeMethod , null, listRelations , args);
			if (relation != null)
			return new Relation(relation);
			return null;
		}

		public evrilix.cRM.COM.Relation ItemByName( string relationName )
		{
			object[] args = {relationName};
			object relation;
			relation = listRelations.GetType().InvokeMember("ItemByName",  BindingFlags.InvokeMethod , null, listRelations , args);
			if (relation != null)
			return new Relation(relation);
			return null;
		}
	}
}
