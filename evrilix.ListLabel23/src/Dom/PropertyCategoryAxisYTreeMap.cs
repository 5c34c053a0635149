/*
 * Y axis of a tree map chart, adding the chart rows, grid lines and the maximum entry count to
 * PropertyCategoryAxisBase.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyCategoryAxisYTreeMap : PropertyCategoryAxisBase
	{
		internal PropertyCategoryAxisYTreeMap(DomItem item) : base (item) {}

		public CollectionChartRows Rows
		{	
			get	
			{
				// As with the other axes, each access builds and initializes a fresh rows
				// collection.
				CollectionChartRows collection = new CollectionChartRows(GetObject("Rows", true));
				collection.InitializeList();
				return collection;
			}	
		}

		public PropertyGridLines GridLines
		{	
			get	
			{
				try {return new PropertyGridLines(GetObject("GridLines", true));}
				catch(LL_UnknownProperty_Exception ) 
				{ return null; };
			}	
		}

		public PropertyMaxEntryCount MaxEntryCount
		{	
			get	
			{
				// Both sub-object getters here return null instead of throwing when the object is
				// unknown.
				try {return new PropertyMaxEntryCount(GetObject("MaxEntryCount", true));}
				catch(LL_UnknownProperty_Exception ) 
				{ return null; };
			}	
		}
	}
}
