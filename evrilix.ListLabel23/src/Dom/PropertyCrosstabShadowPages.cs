namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// crosstab shadow pages configuration
    /// </summary>
    public class PropertyCrosstabShadowPages : PropertyShadowPagesBase
    {
        internal PropertyCrosstabShadowPages(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// the distance property of "ShadowPage" specifies how far the crosstab table starting from the top edge of the shadow page. 
        /// This distance is given in logical units with automatic unit postfixes. 
        /// The default value (if ShadowPage is active but DistanceTop has no value) is the maximum system header height. 
        /// You can build up your "ShadowPage" using this variable (or by label the lower and upper bound of the output area by a comb:pagebreak group).
        /// </summary>
        public string DistanceTop
        {
            // This is a raw pass-through with no exception handling, so unlike most properties
            // here an unknown property exception reaches the caller.
            get { return this.GetProperty("DistanceTop"); }
            set { this.SetProperty("DistanceTop", value); }
        }
    }
}
