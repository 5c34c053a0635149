namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Representing a descendant of <see cref="CrosstabCellBase"/>, the crosstab group label cell object contains all properties, 
    /// which are relevant for defining a cell in the group label area.
    /// </summary>
    public class CrosstabCellGroupLabel : CrosstabCellBase
	{
		internal CrosstabCellGroupLabel(DomItem item) : base(item)
		{
		}

		// members corresponding to properties
		public string ShowSpanLabel				{ get {return GetProperty("ShowSpanLabel"); } set {SetProperty("ShowSpanLabel", value); }}
		/// <summary>
		/// These wrappers are created on every access rather than cached, so each read returns a
		/// new object for the same child.
		/// </summary>
		public PropertySortOrderAscending SortOrderAscending	{ get { return new PropertySortOrderAscending(this.GetObject("SortOrderAscending", true)); } }
		public PropertyMaxEntryCount MaxEntryCount				{ get { return new PropertyMaxEntryCount(this.GetObject("MaxEntryCount", true)); } }
		public PropertyAutoFill AutoFill						{ get { return new PropertyAutoFill(this.GetObject("AutoFill", true)); } }

        /// <summary>
        /// determines whether the label cell can be expanded by the end-user
        /// </summary>
        public string Expandable
        {
            get
            {
                // An unknown property makes the getter return an empty string and the setter
                // silently do nothing.
                try
                {
                    return this.GetProperty("Expandable");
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
                    this.SetProperty("Expandable", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }
}
