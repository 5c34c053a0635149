/*
 * Typed view of a background object that shares the given item's parent and handle. It reads and
 * writes Visible and Rounding as strings and hands out wrappers for its Filling, Frame and Shadow
 * sub-objects.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyBackground : DomItem
	{
		internal PropertyBackground(DomItem item)
				: base(item.Parent, item.Handle) { }

		public string Visible
		{	
			get	
			{	
				return GetProperty("Visible");			
			}	
			set	
			{
                SetProperty("Visible", value);
			}
		}

		/// <summary>
		/// Each access builds a fresh wrapper around the object GetObject returns; nothing is
		/// cached here, so two reads give two wrapper instances.
		/// </summary>
		public PropertyFillingWithBitmap Filling
		{	
			get	
			{
				return new PropertyFillingWithBitmap(GetObject("Filling", true));
			}	
		}

		public PropertyRectangleFrame Frame
		{	
			get	
			{
				return new PropertyRectangleFrame(GetObject("Frame", true));
			}	
		}

		public string Rounding
		{	
			get	
			{	
				return GetProperty("Rounding");			
			}	
			set	
			{
                SetProperty("Rounding", value);
			}
		}

		public PropertyShadow Shadow
		{	
			get	
			{
				return new PropertyShadow(GetObject("Shadow", true));
			}	
		}
	}
}
