/*
 * Wraps a late-bound view configuration and reads its table, field and sort-order metadata by
 * member name through Type.InvokeMember. Scalar properties use GetProperty, while per-field
 * queries are invoked as methods that take a field index or a name; results are converted by
 * parsing their text into long or bool, or with ToString. Relations, record sets and code
 * definitions are wrapped in ListRelations, RecordSet and ListCodeDefinitions, or returned as
 * null. The constructor gives the object to a Finalizer and registers the wrapper in
 * ObjectRefList.Instance.
 */
using System;
using System.Reflection;

namespace evrilix.cRM.COM
{
	public class ViewConfig : IDisposable
	{
		/// <summary>
		/// Not checked for null in the constructor; IsNull reports that case, and every member
		/// below throws NullReferenceException from GetType on null.
		/// </summary>
		private object viewConfig = null;
    	private evrilix.cRM.COM.Finalizer finalizer;

		public ViewConfig(object  viewConfig)
		{
			this.viewConfig = viewConfig;
			this.finalizer = new evrilix.cRM.COM.Finalizer(this.viewConfig);
			evrilix.cRM.COM.ObjectRefList.Instance.Add(this);
			System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Creating ViewConfig!");
		}
		
		~ViewConfig()
		{
			Dispose();
		}

		public void Dispose()
		{
			System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) ViewConfig!");
			if (this.finalizer != null)
			{
				this.finalizer.Dispose();
			}
		}


		
		public bool IsNull()
		{
			return viewConfig == null;
		}

		public string DBTableName 
		{
			get 
			{
				return viewConfig.GetType().InvokeMember("DBTableName",  BindingFlags.GetProperty , null, viewConfig , null).ToString();
			}
		}

		public string FamilyName 
		{
			get 
			{
				return viewConfig.GetType().InvokeMember("FamilyName",  BindingFlags.GetProperty , null, viewConfig , null).ToString();
			}
		}

		public long FldCount 
		{
			get 
			{
				return Int64.Parse(viewConfig.GetType().InvokeMember("FldCount",  BindingFlags.GetProperty , null, viewConfig , null).ToString());
			}
		}

		public string Name 
		{
			get 
			{
				return viewConfig.GetType().InvokeMember("Name",  BindingFlags.GetProperty , null, viewConfig , null).ToString();
			}
		}

		public string PrimaryKeyFldName 
		{
			get 
			{
				return viewConfig.GetType().InvokeMember("PrimaryKeyFldName",  BindingFlags.GetProperty , null, viewConfig , null).ToString();
			}
		}

		public evrilix.cRM.COM.ListRelations Relations 
		{
			get
			{
				object relations;
				// Read as a property; each read wraps the result in a new ListRelations that
				// registers itself separately.
				relations = viewConfig.GetType().InvokeMember("Relations", BindingFlags.GetProperty , null, viewConfig , null);
					if (relations != null)
				return new ListRelations(relations);
				return null;
			}
		}

		public long SortOrderCount 
		{
			get 
			{
				return Int64.Parse(viewConfig.GetType().InvokeMember("SortOrderCount",  BindingFlags.GetProperty , null, viewConfig , null).ToString());
			}
		}
	
		public evrilix.cRM.COM.RecordSet CreateRecordSet()
		{
			object recordSet;
				// With a null argument array the member is invoked with no arguments; the overload
				// below calls the same member name with the filter as its only argument.
				recordSet = viewConfig.GetType().InvokeMember("CreateRecordSet",  BindingFlags.InvokeMethod , null, viewConfig , null);
				if (recordSet != null)
			return new RecordSet(recordSet);
			return null;
		}

		public evrilix.cRM.COM.RecordSet CreateRecordSet( string initialFilter )
		{
			object[] args = {initialFilter};
			object recordSet;
			recordSet = viewConfig.GetType().InvokeMember("CreateRecordSet",  BindingFlags.InvokeMethod , null, viewConfig , args);
			if (recordSet != null)
			return new RecordSet(recordSet);
			return null;
		}

		public evrilix.cRM.COM.ListCodeDefinitions CodeDefinitions( string fieldName )
		{
			object[] args = {fieldName};
			object codeDefinitions;
			// fieldName is the only argument; the result is wrapped in a ListCodeDefinitions or
			// returned as null.
			codeDefinitions = viewConfig.GetType().InvokeMember("CodeDefinitions",  BindingFlags.InvokeMethod , null, viewConfig , args);
			if (codeDefinitions != null)
			return new ListCodeDefinitions(codeDefinitions);
			return null;
		}

		public long FldDec( long index )
		{
			object[] args = {index};
			// Pattern for the index-based Fld methods: the index is boxed as Int64 and the text of
			// the reply is parsed, so a reply of 2 becomes 2L, and a non-numeric reply throws
			// FormatException.
			return Int64.Parse(viewConfig.GetType().InvokeMember("FldDec",  BindingFlags.InvokeMethod , null, viewConfig , args).ToString());
		}

		public bool FldExists( string name )
		{
			object[] args = {name} ;
			// Boolean.Parse needs text such as "True" or "False", so a numeric reply such as -1
			// throws FormatException.
			return Boolean.Parse(viewConfig.GetType().InvokeMember("FldExists",  BindingFlags.InvokeMethod , null, viewConfig , args).ToString());
		}


		public string FldName( long index )
		{
			object[] args = {index};
			return  viewConfig.GetType().InvokeMember("FldName",  BindingFlags.InvokeMethod , null, viewConfig , args).ToString();
		}

		public string FldAlias( long index )
		{
			object[] args = {index};
			return viewConfig.GetType().InvokeMember("FldAlias",  BindingFlags.InvokeMethod , null, viewConfig , args).ToString();
		}

		public string FldAliasByName( string name )
		{
			object[] args = {name};
			// Looks up the alias by field name instead of by index; a null reply makes ToString
			// throw NullReferenceException.
			return viewConfig.GetType().InvokeMember("FldAliasByName",  BindingFlags.InvokeMethod , null, viewConfig , args).ToString();
		}
        
		public long FldLen( long index )
		{
			object[] args = {index};
			return Int64.Parse(viewConfig.GetType().InvokeMember("FldLen",  BindingFlags.InvokeMethod , null, viewConfig , args).ToString());
		}

		public bool FldReadOnly( long index )
		{
			object[] args = {index};
			return Boolean.Parse(viewConfig.GetType().InvokeMember("FldReadOnly",  BindingFlags.InvokeMethod , null, viewConfig , args).ToString());
		}

		public long FldType( long index )
		{
			object[] args = {index};
			return Int64.Parse(viewConfig.GetType().InvokeMember("FldType",  BindingFlags.InvokeMethod , null, viewConfig , args).ToString());
		}

		public long FldTypePhys( long index )
		{
			object[] args = {index};
			return Int64.Parse(viewConfig.GetType().InvokeMember("FldTypePhys",  BindingFlags.InvokeMethod , null, viewConfig , args).ToString());
		}

		public string SortOrderName( long index )
		{
			object[] args = {index};
			// As in the Fld methods, the index is boxed as Int64, and the reply is converted with
			// ToString.
			return viewConfig.GetType().InvokeMember("SortOrderName",  BindingFlags.InvokeMethod , null, viewConfig , args).ToString();
		}
	}
}
