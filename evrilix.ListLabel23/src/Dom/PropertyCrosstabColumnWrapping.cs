namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Representing a first level descendant of the crosstab object, the crosstab column wrapping object contains all properties, 
    /// that control the way the crosstab table breaks across the pages. It is used as parts of <see cref="PropertyCrosstabDefinition"/>.
    /// </summary>
    public class PropertyCrosstabColumnWrapping : PropertyCrosstabWrapping
    {
        internal PropertyCrosstabColumnWrapping(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// gets the <see cref="PropertyCrosstabShadowPages"/>
        /// </summary>
        /// <value><see cref="PropertyCrosstabShadowPages"/> object</value>
        public PropertyCrosstabShadowPages ShadowPages
        {
            // The wrapper is created anew on each access of the ShadowPages child.
            get { return new PropertyCrosstabShadowPages(this.GetObject("ShadowPages", true)); }
        }
    }
}
