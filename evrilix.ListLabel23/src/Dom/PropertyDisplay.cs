/*
 * Display settings of the wrapped object: original size, alignment and isotropic scaling, all as
 * strings.
 */
namespace evrilix.ListLabel23.Dom
{
	using System;

	public class PropertyDisplay : DomItem
	{
		internal PropertyDisplay(DomItem item)
				: base(item.Parent, item.Handle) { }

		public string OriginalSize
		{	
			get	
			{	
				return GetProperty("OriginalSize");			
			}	
			set	
			{
                SetProperty("OriginalSize", value);
			}
		}

		public string Alignment
		{	
			get	
			{
				// Only the Alignment getter is guarded. An unknown property reads as empty, while
				// its setter and the other two properties throw.
				try {return GetProperty("Alignment");}
				catch(LL_UnknownProperty_Exception ) 
				{ return String.Empty; };
			}	
			set	
			{
                SetProperty("Alignment", value);
			}
		}

		public string Isotropic
		{	
			get	
			{	
				return GetProperty("Isotropic");			
			}	
			set	
			{
                SetProperty("Isotropic", value);
			}
		}
	}
}
