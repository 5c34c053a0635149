/*
 * Wraps a gauge pointer item and exposes its color, size and style as string properties. Each
 * getter and setter makes a single call by property name on the underlying item, with no caching
 * and no conversion.
 */
using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for specifying the gauge pointer.</summary>
    public class PropertyPointer: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyPointer(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Color of pointer.</summary>
        public String Color
        {
            get
            {
                return GetProperty("Color");
            }
            set
            {
                SetProperty("Color", value);
            }
        }

        /// <summary>Size of pointer.</summary>
        public String Size
        {
            // The size is kept as text and not converted here, so whatever string is set is handed
            // over exactly as given.
            get
            {
                return GetProperty("Size");
            }
            set
            {
                SetProperty("Size", value);
            }
        }

        /// <summary>Design of pointer.</summary>
        public String Style
        {
            get
            {
                return GetProperty("Style");
            }
            set
            {
                SetProperty("Style", value);
            }
        }
    }
}
