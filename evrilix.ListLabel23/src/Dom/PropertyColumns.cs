/*
 * Multi-column layout settings. Count and distance pass straight through, while the column break
 * settings tolerate objects that lack them.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyColumns : DomItem
	{
		internal PropertyColumns(DomItem item)
				: base(item.Parent, item.Handle) { }

		public string Count
		{	
			get	
			{	
				return GetProperty("Count");			
			}	
			set	
			{
                SetProperty("Count", value);
			}
		}

		public string Distance
		{	
			get	
			{	
				return GetProperty("Distance");			
			}	
			set	
			{
                SetProperty("Distance", value);
			}
		}

		public string ColumnBreakCondition
		{	
			get
			{
				// When the object has no "ColumnBreakCondition", the getter reports the string
				// "false" rather than an empty string, unlike the other tolerant getters here.
				try {return GetProperty("ColumnBreakCondition");}
				catch(LL_UnknownProperty_Exception ) 
				{ return "false"; };
			}	
			set
			{
				try {SetProperty("ColumnBreakCondition", value);}
				catch(LL_UnknownProperty_Exception ) 
				{ };
			}
		}

		public string ColumnBreakBefore
		{	
			get
			{
				// A missing "ColumnBreakBefore" reads as empty, and writes to it are ignored.
				try {return GetProperty("ColumnBreakBefore");}
				catch(LL_UnknownProperty_Exception ) 
				{ return string.Empty; };
			}	
			set
			{
				try {SetProperty("ColumnBreakBefore", value);}
				catch(LL_UnknownProperty_Exception ) 
				{ };
			}
		}
	}
}
