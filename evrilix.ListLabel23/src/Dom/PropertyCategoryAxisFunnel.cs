/*
 * Wraps the category axis of a funnel chart. It derives from DomItem directly rather than from the
 * axis base, so it redeclares SourceMode, Filter and Value. It also offers its own
 * "CoordinateLabelPie" label and a funnel-specific placement type.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyCategoryAxisFunnel : DomItem
	{
		internal PropertyCategoryAxisFunnel(DomItem item)
				: base(item.Parent, item.Handle) { }

		public PropertyChartLabelCoordinate CoordinateLabelPie
		{	
			get	
			{
				return new PropertyChartLabelCoordinate(GetObject("CoordinateLabelPie", true));
			}	
		}

		public PropertyChartLabel Label
		{	
			get	
			{
				return new PropertyChartLabel(GetObject("Label", true));
			}	
		}

		/// <summary>
		/// Same property name as the base axis's placement, but wrapped as
		/// CoordinateLabelPlacementFunnel instead of CoordinateLabelPlacement.
		/// </summary>
		public CoordinateLabelPlacementFunnel CoordinateLabelPlacement
		{	
			get	
			{
				return new CoordinateLabelPlacementFunnel(GetObject("CoordinateLabelPlacement", true));
			}	
		}

		public string SourceMode
		{	
			get	
			{	
				return GetProperty("SourceMode");			
			}	
			set	
			{
                SetProperty("SourceMode", value);
			}
		}

		public string Filter
		{	
			get
			{
				// Tolerant accessors: an unknown "Filter" reads as empty and a write to it is
				// discarded, whereas SourceMode above has no such guard.
				try {return GetProperty("Filter");}
				catch(LL_UnknownProperty_Exception ) 
				{ return string.Empty; };
			}	
			set	
			{
				try {SetProperty("Filter", value);}
				catch(LL_UnknownProperty_Exception ) 
				{ };
			}
		}

		public string Value
		{	
			get
			{
				try {return GetProperty("Value");}
				catch(LL_UnknownProperty_Exception ) 
				{ return string.Empty; };
			}	
			set	
			{
				try {SetProperty("Value", value);}
				catch(LL_UnknownProperty_Exception ) 
				{ };
			}
		}


	}
}
