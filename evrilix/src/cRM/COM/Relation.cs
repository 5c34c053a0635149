/*
 * Wraps one late-bound relation and reads its alias, field names and type by member name through
 * reflection. Construction gives the object to a Finalizer and registers the wrapper in
 * ObjectRefList.Instance; Dispose and the destructor forward to that Finalizer.
 */
using System;
using System.Diagnostics;
using System.Reflection;

namespace evrilix.cRM.COM
{
	public class Relation : IDisposable
	{
	    /// <summary>
	    /// Public, unlike the wrapped field in the other wrappers, so other code can reach the raw
	    /// object directly; assigning a new value later does not change the reference already
	    /// handed to the Finalizer.
	    /// </summary>
	    public object relation = null;
	    private evrilix.cRM.COM.Finalizer finalizer;

		public Relation(object relation)
		{
			this.relation = relation;
			this.finalizer = new evrilix.cRM.COM.Finalizer(this.relation);
			evrilix.cRM.COM.ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating Relation!");
		}
		
		~Relation()
		{
			Dispose();
		}

		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Relation!");
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}
		
		
		public bool IsNull()
		{
			return relation == null;
		}

		public string  Alias 
		{
			get 
			{
				return relation.GetType().InvokeMember("Alias",  BindingFlags.GetProperty , null, relation , null).ToString();
			}
		}

		public string FieldName 
		{
			get 
			{
				return relation.GetType().InvokeMember("FieldName",  BindingFlags.GetProperty , null, relation , null).ToString();
			}
		}

		public string ForeignViewName 
		{
			get 
			{
				return relation.GetType().InvokeMember("ForeignViewName",  BindingFlags.GetProperty , null, relation , null).ToString();
			}
		}

		public string ForeignViewFieldName 
		{
			get 
			{
				return relation.GetType().InvokeMember("ForeignViewFieldName",  BindingFlags.GetProperty , null, relation , null).ToString();
			}
		}

		public long RelType 
		{
			get 
			{
				// RelType is parsed from the value's text, so a numeric 2 becomes 2L, and
				// non-numeric text throws FormatException.
				return Int64.Parse(relation.GetType().InvokeMember("RelType",  BindingFlags.GetProperty , null, relation , null).ToString());
			}
		}
	}
}
