/*
 * X axis of a radar chart, built on PropertyCategoryAxisBase rather than PropertyCategoryAxis,
 * adding only the tick mark color and grid lines.
 */
namespace evrilix.ListLabel23.Dom
{
	public class PropertyCategoryAxisXRadar : PropertyCategoryAxisBase
	{
		internal PropertyCategoryAxisXRadar(DomItem item) : base (item) {}


        public string TickmarkColor
        {
            get
            {
                // The getter yields an empty string when the property is unknown, but the setter
                // has no catch and passes the exception to the caller.
                try { return GetProperty("TickmarkColor"); }
                catch (LL_UnknownProperty_Exception)
                { return string.Empty; };
            }
            set
            {
                SetProperty("TickmarkColor", value);
            }
        }

		public PropertyGridLines GridLines
		{	
			get	
			{
				// Null when no "GridLines" object exists.
				try {return new PropertyGridLines(GetObject("GridLines", true));}
				catch(LL_UnknownProperty_Exception ) 
				{ return null; };
			}	
		}
	}
}
