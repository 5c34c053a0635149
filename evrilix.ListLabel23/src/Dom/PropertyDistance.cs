using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for specifying the gap between the scale mark and its labels.</summary>
    public class PropertyDistance: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyDistance(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Automatic distance.</summary>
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
