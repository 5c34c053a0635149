/*
 * Wraps a page break preference node with two unguarded string settings, Level and Force;
 * exceptions from GetProperty or SetProperty reach the caller.
 */
namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// crosstab wrapping page break preferences configuration
    /// </summary>
    public class PropertyCrosstabPageBreakPreferences : DomItem
    {
        internal PropertyCrosstabPageBreakPreferences(DomItem item) : base(item.Parent, item.Handle)
		{
    	}

		public string Level  
		{
			get {return GetProperty("Level");}
			set {SetProperty("Level", value);}
		}
		public string Force 
		{
			get {return GetProperty("Force");}
			set {SetProperty("Force", value);}
		}
    }
}
