/*
 * Wraps a crosstab sum label's summary node with two unguarded string settings, Show and
 * BeforeEntries, passed through GetProperty and SetProperty by name.
 */
namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// summary type configuration
    /// </summary>
    public class PropertyCrosstabSummary : DomItem
    {
        internal PropertyCrosstabSummary(DomItem item) : base(item.Parent, item.Handle)
		{
    	}

		public string Show  
		{
			get {return GetProperty("Show");}
			set {SetProperty("Show", value);}
		}
		public string BeforeEntries  
		{
			get {return GetProperty("BeforeEntries");}
			set {SetProperty("BeforeEntries", value);}
		}
    }
}
