/*
 * Abstract category-axis wrapper that adds sorting, tick and label settings on top of
 * PropertyCategoryAxisBase. Properties that some axis objects may lack catch
 * LL_UnknownProperty_Exception and fall back to an empty string, a silently dropped write, or
 * null.
 */
namespace evrilix.ListLabel23.Dom
{
	public abstract class PropertyCategoryAxis : PropertyCategoryAxisBase
	{
		internal PropertyCategoryAxis(DomItem item) : base (item) {}

		public string Sorted
		{	
			get
			{
				// An unknown "Sorted" property reads as an empty string instead of throwing, and
				// the setter likewise discards the write.
				try {return GetProperty("Sorted");}
				catch(LL_UnknownProperty_Exception ) 
				{ return string.Empty; };
			}	
			set	
			{
				try {SetProperty("Sorted", value);}
				catch(LL_UnknownProperty_Exception ) 
				{ };
			}
		}

		public string IntermediateTickCount
		{	
			get
			{
				try {return GetProperty("IntermediateTickCount");}
				catch(LL_UnknownProperty_Exception ) 
				{ return string.Empty; };
			}	
			set	
			{
				try {SetProperty("IntermediateTickCount", value);}
				catch(LL_UnknownProperty_Exception ) 
				{ };
			}
		}

		public string TickmarkColor
		{	
			get
			{
				try {return GetProperty("TickmarkColor");}
				catch(LL_UnknownProperty_Exception ) 
				{ return string.Empty; };
			}	
			// Unlike its getter, this setter has no catch, so an LL_UnknownProperty_Exception
			// reaches the caller.
			set	
			{
                SetProperty("TickmarkColor", value);
			}
		}

		public PropertyGridLines GridLines
		{	
			get	
			{
				// Returns null when the axis has no "GridLines" object, so callers must check
				// before using it.
				try {return new PropertyGridLines(GetObject("GridLines", true));}
				catch(LL_UnknownProperty_Exception ) 
				{ return null; };
			}	
		}

		public PropertyChartLabel Label
		{	
			get	
			{
				return new PropertyChartLabel(GetObject("Label", true));
			}	
		}
	}
}
