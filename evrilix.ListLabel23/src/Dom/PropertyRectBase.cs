using System;
using System.Globalization;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Base class for all classes which have to define a rectangle.</summary>
    public class PropertyRectBase: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyRectBase(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Lower boundary of the rectangle.</summary>
        public double Bottom
        {
            get
            {
                // Invariant culture keeps '.' as the decimal separator, so "1.5" parses the same
                // on any system locale; non-numeric text throws FormatException.
                return Convert.ToDouble(GetProperty("Bottom"), CultureInfo.InvariantCulture);
            }
            set
            {
                // Written with invariant culture so that the getter can parse it back, for example
                // 2.25 is stored as "2.25".
                SetProperty("Bottom", value.ToString(CultureInfo.InvariantCulture));
            }
        }

        /// <summary>Left boundary of the rectangle.</summary>
        public double Left
        {
            get
            {
                // Invariant-culture parse, the same as Bottom.
                return Convert.ToDouble(GetProperty("Left"), CultureInfo.InvariantCulture);
            }
            set
            {
                // Invariant-culture write, matching the getter.
                SetProperty("Left", value.ToString(CultureInfo.InvariantCulture));
            }
        }

        /// <summary>Right boundary of the rectangle.</summary>
        public double Right
        {
            get
            {
                // Invariant-culture parse, the same as Bottom.
                return Convert.ToDouble(GetProperty("Right"), CultureInfo.InvariantCulture);
            }
            set
            {
                // Invariant-culture write, matching the getter.
                SetProperty("Right", value.ToString(CultureInfo.InvariantCulture));
            }
        }

        /// <summary>Upper boundary of the rectangle.</summary>
        public double Top
        {
            get
            {
                // Invariant-culture parse, the same as Bottom.
                return Convert.ToDouble(GetProperty("Top"), CultureInfo.InvariantCulture);
            }
            set
            {
                // Invariant-culture write, matching the getter.
                SetProperty("Top", value.ToString(CultureInfo.InvariantCulture));
            }
        }
    }
}
