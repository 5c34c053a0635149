namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Representing a first level descendant of the crosstab object, the crosstab dimension object contains all properties, 
    /// that control the way the crosstab table breaks across the pages. It is used as parts of <see cref="PropertyCrosstabDefinition"/>.
    /// </summary>
    public class PropertyCrosstabDimension : DomItem
    {
        internal PropertyCrosstabDimension(DomItem item) : base(item.Parent, item.Handle)
		{
    	}

        /// <summary>
        /// returns set of statements that are stored within a description
        /// </summary>
        /// <value>a <see cref="CollectionFormulas"/> object</value>
		public CollectionFormulas Groupings { get { CollectionFormulas ret = new CollectionFormulas(this.GetObject("Groupings", true)); ret.InitializeList(); return ret; } }
		/// <summary>
		/// Every access builds and fills a new collection, so repeated reads go back to the DOM
		/// each time and the results are not shared.
		/// </summary>
		public CollectionCrosstabCellGroupLabels GroupLabel { get { CollectionCrosstabCellGroupLabels ret = new CollectionCrosstabCellGroupLabels(this.GetObject("GroupLabel", true)); ret.InitializeList(); return ret;  } }
		public CollectionCrosstabCellSumLabels SumLabel { get { CollectionCrosstabCellSumLabels ret = new CollectionCrosstabCellSumLabels(this.GetObject("SumLabel", true)); ret.InitializeList(); return ret;  } }
    }
}
