namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Representing a first level descendant of the crosstab object, the crosstab wrapping object contains all properties, 
    /// that control the way the crosstab table breaks across the pages. It is used as parts of <see cref="PropertyCrosstabDefinition"/>.
    /// </summary>
    public class PropertyCrosstabWrapping : DomItem
    {
        internal PropertyCrosstabWrapping(DomItem item) : base(item.Parent, item.Handle)
		{
    	}

		/// <summary>
		/// A new wrapper over the child object is created on every read.
		/// </summary>
		public PropertyCrosstabPageBreakPreferences PageBreakPreferences 			{ get { return new PropertyCrosstabPageBreakPreferences(this.GetObject("PageBreakPreferences", true)); } }
		public string RepeatLabels										{ get {return GetProperty("RepeatLabels"); } set {SetProperty("RepeatLabels", value); }}
    }
}
