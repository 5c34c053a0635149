using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining the start or end value of the gauge's scale.</summary>
    public class PropertyScaleLimits: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyScaleLimits(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>The limit value of the scale.</summary>
        public String Value
        {
            get
            {
                // The limit is kept as a string.
                return GetProperty("Value");
            }
            set
            {
                SetProperty("Value", value);
            }
        }

        /// <summary>Toggles fitting the limit to the value distance.</summary>
        public String FitToDistance
        {
            get
            {
                // Kept as a string rather than a bool.
                return GetProperty("FitToDistance");
            }
            set
            {
                SetProperty("FitToDistance", value);
            }
        }
    }
}
