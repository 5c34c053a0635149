/*
 * Contents and line-type override of the wrapped object. Both reads fall back to an empty string,
 * and both writes are silently skipped, when the object lacks the property.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyVisual : DomItem
	{
		public PropertyVisual(DomItem item)
				: base(item.Parent, item.Handle) { }

		public string Contents
		{	
			get
			{
				try {return GetProperty("Contents");}
				catch(LL_UnknownProperty_Exception ) 
				{ return string.Empty; };
			}	
			set	
			{
				try {SetProperty("Contents", value);}
				catch(LL_UnknownProperty_Exception ) 
				{ };
			}
		}

		public string LineTypeOverride
		{	
			get
			{
				try {return GetProperty("LineTypeOverride");}
				catch(LL_UnknownProperty_Exception ) 
				{ return string.Empty; };
			}	
			set	
			{
				try {SetProperty("LineTypeOverride", value);}
				catch(LL_UnknownProperty_Exception ) 
				{ };
			}
		}
	}
}
