/*
 * Exposes the horizontal alignment settings of an existing DOM object as string properties; the
 * wrapper reuses the given item's parent and handle, so every read and write goes to that same
 * object.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyAlignmentHorizontal : DomItem
	{
		internal PropertyAlignmentHorizontal(DomItem item)
				: base(item.Parent, item.Handle) { }

		public string Alignment
		{	
			get	
			{	
				return GetProperty("Alignment");			
			}	
			set	
			{
                SetProperty("Alignment", value);
			}
		}

		public string DecimalPosition
		{	
			get	
			{	
				return GetProperty("DecimalPosition");			
			}	
			set	
			{
                SetProperty("DecimalPosition", value);
			}
		}
	}
}
