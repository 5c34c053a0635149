using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining the starting point of the gauge scale.</summary>
    public class PropertyStartValue: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyStartValue(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Controls automatic start value mode.</summary>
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

        /// <summary>The starting value at which the gauge's fill begins.</summary>
        public String Value
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("Value");
            }
            set
            {
                SetProperty("Value", value);
            }
        }
    }
}
