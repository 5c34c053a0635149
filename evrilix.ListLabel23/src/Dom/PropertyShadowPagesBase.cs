/*
 * Base for crosstab and Gantt shadow page wrappers, exposing the shared Active setting as an
 * unguarded string.
 */
namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// configuration of shadow pages
    /// </summary>
    public class PropertyShadowPagesBase : DomItem
    {
        internal PropertyShadowPagesBase(DomItem item) : base(item.Parent, item.Handle)
		{
    	}

		public string Active 
		{
			get {return GetProperty("Active");}
			set {SetProperty("Active", value);}
		}
    }
}
