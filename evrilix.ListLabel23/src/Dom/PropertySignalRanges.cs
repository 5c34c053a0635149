using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining signal ranges.</summary>
    public class PropertySignalRanges: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertySignalRanges(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Controls the visibility of the signal ranges.</summary>
        public String Visible
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("Visible");
            }
            set
            {
                SetProperty("Visible", value);
            }
        }

        /// <summary>Range of the signal ranges.</summary>
        public PropertyDisplayRange DisplayRange
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyDisplayRange(GetObject("DisplayRange", true));
            }
        }

        /// <summary>List of the signal range items.</summary>
        public CollectionSignalItems List
        {
            get
            {
                // Unlike the shape collections, this is rebuilt on every access, so each read
                // reflects the current underlying list.
                CollectionSignalItems collectionSignalItems = new CollectionSignalItems(GetObject("List", true));
                // The collection must be filled before it is returned.
                collectionSignalItems.InitializeList();
                return collectionSignalItems;
            }
        }
    }
}
