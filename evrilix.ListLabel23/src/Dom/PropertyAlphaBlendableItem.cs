using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for specifying the alpha-blended parts of the scale.</summary>
    public class PropertyAlphaBlendableItem: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyAlphaBlendableItem(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Alpha blending intensity.</summary>
        public String Alpha
        {
            get
            {
                // Alpha is kept as a string rather than a number.
                return GetProperty("Alpha");
            }
            set
            {
                SetProperty("Alpha", value);
            }
        }

        /// <summary>Color used for alpha blending.</summary>
        public String Color
        {
            get
            {
                // Color text, passed through unchanged.
                return GetProperty("Color");
            }
            set
            {
                SetProperty("Color", value);
            }
        }

        /// <summary>Format of alpha blending.</summary>
        public String Style
        {
            get
            {
                // Style text, passed through unchanged.
                return GetProperty("Style");
            }
            set
            {
                SetProperty("Style", value);
            }
        }
    }
}
