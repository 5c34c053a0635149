namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Gantt shadow pages configuration
    /// </summary>
    public class PropertyGanttShadowPages : PropertyShadowPagesBase
    {
        internal PropertyGanttShadowPages(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// the repeat labels property causes the Gantt label columns to be displayed not only on the first page but also on 
        /// shadow pages (like in crosstab tables). 
        /// </summary>
        public string RepeatLabels
        {
            // This is a raw pass-through, so an unknown property exception is not caught here.
            get { return this.GetProperty("RepeatLabels"); }
            set { this.SetProperty("RepeatLabels", value); }
        }
    }
}
