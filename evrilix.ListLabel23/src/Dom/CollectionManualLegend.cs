namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// enumerates the loaded manual legend items
    /// </summary>
    public class CollectionManualLegend : DomCollectionBase
    {
        internal CollectionManualLegend(DomItem item) : base(item)
		{
		}

		// fill list with data of table
		internal override void InitializeList()
		{
			// Clear first so that calling this again rebuilds the list rather than appending a
			// second copy of every legend item.
			Clear();
			// The count is read once from the underlying item, so items added while the loop runs
			// are not picked up until the next call.
			int count = this.DomItem.ItemCount;
			for (int loop = 0; loop < count; loop++)
				Insert(loop, new PropertyLegendItem(this.DomItem[loop]));
		}

        /// <summary>
        /// indexed access to <see cref="PropertyLegendItem"/> object
        /// </summary>
        /// <param name="index">index</param>
        /// <returns><see cref="PropertyLegendItem"/> object</returns>
        public PropertyLegendItem this[int index] {  get { return (PropertyLegendItem)List[index]; } }

        /// <summary>
        /// returns the enumerator of this collection
        /// </summary>
        /// <returns>enumerator object</returns>
        public CollectionEnumerator<PropertyLegendItem> GetEnumerator()
        {
            // A new enumerator is returned on each call, so separate foreach loops over this
            // collection do not share a position.
            return new CollectionEnumerator<PropertyLegendItem>(this);
        }
    }
}
