/*
 * Default column count and distance, read and written as strings on the object behind the given
 * item's handle. It has the same two members as PropertyColumns but none of its break settings.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyDefaultColumns : DomItem
	{
		internal PropertyDefaultColumns(DomItem item)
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
	}
}
