namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Representing a descendant of <see cref="CrosstabCellBase"/>, the crosstab sum label cell object contains all properties, 
    /// which are relevant for defining a cell in the sum label area.
    /// </summary>
    public class CrosstabCellSumLabel : CrosstabCellBase
	{
		internal CrosstabCellSumLabel(DomItem item) : base(item)
		{
		}

		// members corresponding to properties
		public PropertyCrosstabSummary Summary					{ get { return new PropertyCrosstabSummary(this.GetObject("Summary", true)); } }
	}
}
