/*
 * Holds the horizontal and vertical alignment of an item as two string properties, each forwarded
 * by name to the wrapped item without conversion.
 */
using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Position settings.</summary>
    /// <remarks>Describes the common settings for position.</remarks>
    public class PropertyPosition: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyPosition(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Horizontal align.</summary>
        public String Horizontal
        {
            get
            {
                return GetProperty("Horizontal");
            }
            set
            {
                SetProperty("Horizontal", value);
            }
        }

        /// <summary>Vertical align.</summary>
        public String Vertical
        {
            // Vertical uses its own key, separate from Horizontal, so setting one alignment writes
            // only that key.
            get
            {
                return GetProperty("Vertical");
            }
            set
            {
                SetProperty("Vertical", value);
            }
        }
    }
}
