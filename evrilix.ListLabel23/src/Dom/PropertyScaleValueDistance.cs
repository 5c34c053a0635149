using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class representing value distances on the gauge scale.</summary>
    public class PropertyScaleValueDistance: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyScaleValueDistance(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Automatic value distance.</summary>
        public String Automatic
        {
            get
            {
                // Kept as a string rather than a bool.
                return GetProperty("Automatic");
            }
            set
            {
                SetProperty("Automatic", value);
            }
        }

        /// <summary>Distance value.</summary>
        public String Value
        {
            get
            {
                // Used together with Automatic.
                return GetProperty("Value");
            }
            set
            {
                SetProperty("Value", value);
            }
        }
    }
}
