/*
 * Wraps the category axis of a pie chart over the given item's handle. It offers the pie
 * coordinate label, the "CoordinateLabelOthers" label, placement and MinimumPercentage. It also
 * redeclares the source settings, since it does not derive from the axis base.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyCategoryAxisPie : DomItem
	{
		internal PropertyCategoryAxisPie(DomItem item)
				: base(item.Parent, item.Handle) { }

		public PropertyChartLabelPie CoordinateLabelPie
		{	
			get	
			{
				return new PropertyChartLabelPie(GetObject("CoordinateLabelPie", true));
			}	
		}

		public PropertyChartLabelCoordinateOthers CoordinateLabelOthers
		{	
			get	
			{
				return new PropertyChartLabelCoordinateOthers(GetObject("CoordinateLabelOthers", true));
			}	
		}

		public CoordinateLabelPlacement CoordinateLabelPlacement
		{	
			get	
			{
				return new CoordinateLabelPlacement(GetObject("CoordinateLabelPlacement", true));
			}	
		}

		public string MinimumPercentage
		{	
			get	
			{	
				return GetProperty("MinimumPercentage");			
			}	
			set	
			{
                SetProperty("MinimumPercentage", value);
			}
		}

		public string SamplesForDesigner
		{	
			get
			{
				// Only the read is guarded: an unknown "SamplesForDesigner" reads as empty, while
				// the setter below lets LL_UnknownProperty_Exception through.
				try {return GetProperty("SamplesForDesigner");}
				catch(LL_UnknownProperty_Exception ) 
				{ return string.Empty; };
			}	
			set	
			{
                SetProperty("SamplesForDesigner", value);
			}
		}

		/// <summary>
		/// Sorted, Value and Filter have no guards here, unlike their counterparts in
		/// PropertyCategoryAxisBase, so an unknown name throws on both read and write.
		/// </summary>
		public string Sorted
		{	
			get	
			{	
				return GetProperty("Sorted");			
			}	
			set	
			{
                SetProperty("Sorted", value);
			}
		}

		public string Value
		{	
			get	
			{	
				return GetProperty("Value");			
			}	
			set	
			{
                SetProperty("Value", value);
			}
		}

		public string Filter
		{	
			get	
			{	
				return GetProperty("Filter");			
			}	
			set	
			{
                SetProperty("Filter", value);
			}
		}
	}
}
