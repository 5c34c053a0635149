namespace evrilix.ListLabel23.Dom
{
    using System;

    /// <summary>
    /// Representing a first level descendant of the setupdom, the conditional formatter collection object contains all description properties, 
    /// which are relevant for setting up the list layout.
    /// </summary>
    public class CollectionConditionalFormatterItems : DomCollectionBase
	{
		internal CollectionConditionalFormatterItems(DomItem item) : base(item)
		{
		}

		// fill list with data of table
		internal override void InitializeList()
		{
			// Clear first so that reinitializing replaces the list instead of extending it.
			Clear();
			int count = this.DomItem.ItemCount;
			for (int loop = 0; loop < count; loop++)
			{
				// Each wrapper refers to the DOM child at the same position, so list order matches
				// DOM order.
				ConditionalFormatterItem item = new ConditionalFormatterItem(this.DomItem[loop]);
				Insert(loop, item);
			}
		}

        /// <summary>
        /// indexed access to <see cref="ConditionalFormatterItem"/>
        /// </summary>
        /// <value><see cref="ConditionalFormatterItem"/> object</value>
        public ConditionalFormatterItem this[int index]
		{
			get 
			{
				// Only the upper bound is checked here; a negative index falls through to the list
				// access, which throws its own exception type.
				if (index > this.List.Count - 1)
					throw new System.IndexOutOfRangeException();
				return (ConditionalFormatterItem)List[index]; 
			}
		}

		/// <summary>
        /// creates a new conditional formatter
        /// </summary>
        /// <value><see cref="ConditionalFormatterItem"/> object</value>
        public ConditionalFormatterItem AddNew()
		{
            // The item is created from the collection itself rather than added to the list, so the
            // list shows it only after the next InitializeList.
            return new ConditionalFormatterItem(this);
		}

		/// <summary>
        /// returns the enumerator of this collection
        /// </summary>
        /// <returns>enumerator object</returns>
        public CollectionEnumerator<ConditionalFormatterItem> GetEnumerator()
		{
			return new CollectionEnumerator<ConditionalFormatterItem>(this);
		}
    }
}
