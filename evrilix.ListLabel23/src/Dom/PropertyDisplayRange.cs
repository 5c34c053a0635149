/*
 * Exposes the upper and lower limits of a range as two string properties of the wrapped item, read
 * and written by name.
 */
using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for specifying a numeric range.</summary>
    public class PropertyDisplayRange: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyDisplayRange(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Upper limit.</summary>
        public String Max
        {
            // Both limits pass through as text, so this class neither compares Min with Max nor
            // checks that either value is numeric.
            get
            {
                return GetProperty("Max");
            }
            set
            {
                SetProperty("Max", value);
            }
        }

        /// <summary>Lower limit.</summary>
        public String Min
        {
            get
            {
                return GetProperty("Min");
            }
            set
            {
                SetProperty("Min", value);
            }
        }
    }
}
