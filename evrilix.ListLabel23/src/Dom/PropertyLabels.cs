using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for configuring side labels.</summary>
    public class PropertyLabels: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyLabels(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Controls the visibility of the labels.</summary>
        public String Visible
        {
            get
            {
                return GetProperty("Visible");
            }
            set
            {
                SetProperty("Visible", value);
            }
        }

        /// <summary>Enumerates side label items.</summary>
        /// <remarks>See the class <see cref="CollectionTextItems"/> for more information.</remarks>
        public CollectionTextItems List
        {
            get
            {
                // Rebuilt on every access, the same as SignalRanges.List.
                CollectionTextItems collectionTextItems = new CollectionTextItems(GetObject("List", true));
                // The collection must be filled before it is returned.
                collectionTextItems.InitializeList();
                return collectionTextItems;
            }
        }
    }
}
