/*
 * Wrapping settings Line, Force and FlowControl of the wrapped object, passed through as strings
 * with no exception handling of their own.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyFieldWrapping : DomItem
	{
		internal PropertyFieldWrapping(DomItem item)
				: base(item.Parent, item.Handle) { }

		public string Line
		{	
			get	
			{	
				return GetProperty("Line");			
			}	
			set	
			{
                SetProperty("Line", value);
			}
		}

		public string Force
		{	
			get	
			{	
				return GetProperty("Force");			
			}	
			set	
			{
                SetProperty("Force", value);
			}
		}

		public string FlowControl
		{	
			get	
			{	
				return GetProperty("FlowControl");			
			}	
			set	
			{
                SetProperty("FlowControl", value);
			}
		}
	}
}
