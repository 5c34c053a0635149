namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Representing a descendant of <see cref="CrosstabCellBase"/>, the crosstab content cell object contains all properties, 
    /// which are relevant for defining a cell in the crosstab content area.
    /// </summary>
    public class CrosstabCellContent : CrosstabCellBase
	{
		internal CrosstabCellContent(DomItem item) : base(item)
		{
		}

		// members corresponding to properties
		public string Value				{ get {return GetProperty("Value"); } set {SetProperty("Value", value); }}

        /// <summary>
        /// determines the (sub) cell the current cell relates to. The value of this property supersedes a value that has been set as part of the crosstab table's formula.
        /// </summary>
        public string SubCellLabel
        {
            get
            {
                // When the property is unknown, reading returns an empty string and writing does
                // nothing, so callers never see that exception from here.
                try
                {
                    return this.GetProperty("SubCellLabel");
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
                    this.SetProperty("SubCellLabel", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }
}
