using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining the background</summary>
    public class PropertyShapeBackground: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyShapeBackground(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Controls the visibility of the background</summary>
        public String Visible
        {
            get
            {
                // The visibility is kept as a string (it may be a formula) rather than a bool.
                return GetProperty("Visible");
            }
            set
            {
                SetProperty("Visible", value);
            }
        }

        /// <summary>Background color</summary>
        public String Color
        {
            get
            {
                // Color text is passed through unchanged.
                return GetProperty("Color");
            }
            set
            {
                SetProperty("Color", value);
            }
        }
    }
}
