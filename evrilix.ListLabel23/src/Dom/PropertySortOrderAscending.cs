namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// sort order configuration
    /// </summary>
    public class PropertySortOrderAscending : DomItem
    {
        internal PropertySortOrderAscending(DomItem item) : base(item.Parent, item.Handle)
		{
    	}

        /// <summary>
        /// the sort order property specifies the summarized column (crosstab object) or line (Gantt object) that the content entries of the crosstab table are to be sorted by 
        /// (in either the natural order, or by selecting the crosstab cells content or with respect to a certain summary value). 
        /// If this is not defined the subordinated group levels are sorted. 
        /// If no rows/columns are present the content is not sorted.
        /// </summary>
		public string SortOrder
		{
			get 
            {
                // When the property is unknown, an empty string is returned, so callers cannot
                // tell it apart from an unset value.
                try
                {
                    return GetProperty("SortOrder");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set 
            {
                try
                {
                    // A write to an unknown property is dropped without any signal.
                    SetProperty("SortOrder", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
		}

        /// <summary>
        /// use this property to state a content sub cell index to sort the cells by
        /// </summary>
		public string SubCellIndex
		{
			get 
            {
                // The same unknown-property rule applies here: the getter returns an empty string
                // and the setter does nothing.
                try
                {
                    return GetProperty("SubCellIndex");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set 
            {
                try
                {
                    SetProperty("SubCellIndex", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
		}
    }
}
