/*
 * Shared base for the category-axis wrappers: linear, radar and tree map. It holds the coordinate
 * label, its placement and the source settings. Construction reuses the item's parent and handle,
 * so every subclass views the same object. Properties either pass straight through or, where an
 * axis may lack them, turn LL_UnknownProperty_Exception into an empty string on read and a no-op
 * on write.
 */
namespace evrilix.ListLabel23.Dom
{
	public abstract class PropertyCategoryAxisBase : DomItem
	{
		internal PropertyCategoryAxisBase(DomItem item)
				: base(item.Parent, item.Handle) { }

		/// <summary>
		/// A new label wrapper is created on every access; no wrapper is cached.
		/// </summary>
		public PropertyChartLabelCoordinate CoordinateLabel
		{	
			get	
			{
				return new PropertyChartLabelCoordinate(GetObject("CoordinateLabel", true));
			}	
		}

		public CoordinateLabelPlacement CoordinateLabelPlacement
		{	
			get	
			{
				return new CoordinateLabelPlacement(GetObject("CoordinateLabelPlacement", true));
			}	
		}

		public string SamplesForDesigner
		{	
			get
			{
				try {return GetProperty("SamplesForDesigner");}
				catch(LL_UnknownProperty_Exception ) 
				{ return string.Empty; };
			}	
			set	
			{
				try {SetProperty("SamplesForDesigner", value);}
				catch(LL_UnknownProperty_Exception ) 
				{ };
			}
		}

		/// <summary>
		/// SourceMode and RoundLimits have no guard, so an unknown name surfaces as an exception on
		/// read or write.
		/// </summary>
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

		public string RoundLimits
		{	
			get	
			{	
				return GetProperty("RoundLimits");			
			}	
			set	
			{
                SetProperty("RoundLimits", value);
			}
		}
	}
}
