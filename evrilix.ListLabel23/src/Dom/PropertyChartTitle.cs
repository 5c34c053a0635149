/*
 * Wraps a chart title's contents, font and output formatter over the given item's handle.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyChartTitle : DomItem
	{
		internal PropertyChartTitle(DomItem item)
				: base(item.Parent, item.Handle) { }

		public string Contents
		{	
			get	
			{	
				return GetProperty("Contents");
			}	
			set	
			{
                SetProperty("Contents", value);
			}
		}

		public PropertyFontExt Font
		{	
			get	
			{
				return new PropertyFontExt(GetObject("Font", true));
			}	
		}

		public PropertyOutputFormatterBase OutputFormatter
		{
			get
			{
				// The raw formatter is first wrapped as the base class and then passed through
				// Helper.SafeFormatterCast; that call's result is what callers receive.
				return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(this.GetObject("OutputFormatter", true)));
			}
		}
	}
}
