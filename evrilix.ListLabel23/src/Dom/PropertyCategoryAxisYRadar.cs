/*
 * Y axis of a radar chart on top of PropertyCategoryAxisBase, adding a tolerant Sorted setting,
 * the axis label and the chart rows.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyCategoryAxisYRadar : PropertyCategoryAxisBase
	{
		internal PropertyCategoryAxisYRadar(DomItem item) : base (item) {}

		public string Sorted
		{	
			get
			{
				// An unknown "Sorted" reads as empty and writes to it are dropped.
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

		public PropertyChartLabel Label
		{	
			get	
			{
				return new PropertyChartLabel(GetObject("Label", true));
			}	
		}

		public CollectionChartRows Rows
		{	
			get	
			{
				// A fresh collection is created and initialized on each access.
				CollectionChartRows collection = new CollectionChartRows(GetObject("Rows", true));
				collection.InitializeList();
				return collection;
			}	
		}
	}
}
