/*
 * Typed view of a bookmark object over the given item's handle, passing Level and Text straight
 * through as strings with no conversion or checking.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyBookmark : DomItem
	{
		internal PropertyBookmark(DomItem item)
				: base(item.Parent, item.Handle) { }

		public string Level
		{	
			get	
			{	
				return GetProperty("Level");			
			}	
			set	
			{
                SetProperty("Level", value);
			}
		}

		public string Text
		{	
			get	
			{	
				return GetProperty("Text");			
			}	
			set	
			{
                SetProperty("Text", value);
			}
		}
	}
}
