/*
 * Post-processing Mode and Count of the wrapped object as strings. Unlike most wrappers here, its
 * constructor is public.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyPostProcessing : DomItem
	{
		public PropertyPostProcessing(DomItem item)
				: base(item.Parent, item.Handle) { }

		public string Mode
		{	
			get	
			{	
				return GetProperty("Mode");			
			}	
			set	
			{
                SetProperty("Mode", value);
			}
		}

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
	}
}
