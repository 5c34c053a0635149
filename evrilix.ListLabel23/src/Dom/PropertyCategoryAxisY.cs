/*
 * Y category axis that adds the chart rows collection to PropertyCategoryAxis.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyCategoryAxisY : PropertyCategoryAxis
	{
		internal PropertyCategoryAxisY(DomItem item) : base (item) {}

		public CollectionChartRows Rows
		{	
			get	
			{
				// A new collection is built and InitializeList is called on every access; nothing
				// is cached, unlike the table line collections.
				CollectionChartRows collection = new CollectionChartRows(GetObject("Rows", true));
				collection.InitializeList();
				return collection;
			}	
		}
	}
}
