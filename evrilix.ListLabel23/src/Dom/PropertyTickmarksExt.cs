using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for specifying tick marks.</summary>
    public class PropertyTickmarksExt: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyTickmarksExt(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Controls the visibility of the tick marks.</summary>
        public String Visible
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("Visible");
            }
            set
            {
                SetProperty("Visible", value);
            }
        }

        /// <summary>Color of primary tick marks.</summary>
        public String Color
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("Color");
            }
            set
            {
                SetProperty("Color", value);
            }
        }

        /// <summary>Scale detail level.</summary>
        /// <remarks>The higher <c>DetailLevel</c>, the more marks are shown.</remarks>
        public String DetailLevel
        {
            get
            {
                // A higher level shows more marks; the value is passed through as a string.
                return GetProperty("DetailLevel");
            }
            set
            {
                SetProperty("DetailLevel", value);
            }
        }

        /// <summary>Sub tick mark position.</summary>
        public String SubTickPosition
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("SubTickPosition");
            }
            set
            {
                SetProperty("SubTickPosition", value);
            }
        }

        /// <summary>Tick mark thickness.</summary>
        public String TickWidth
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("TickWidth");
            }
            set
            {
                SetProperty("TickWidth", value);
            }
        }

        /// <summary>Limits the range in which tick marks are shown.</summary>
        public PropertyDisplayRange DisplayRange
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyDisplayRange(GetObject("DisplayRange", true));
            }
        }

        /// <summary>Fill pattern and colors of the tick marks.</summary>
        public PropertyFillingExt Filling
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyFillingExt(GetObject("Filling", true));
            }
        }

        /// <summary>Distance of the tick marks.</summary>
        public PropertyDistance Distance
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyDistance(GetObject("Distance", true));
            }
        }
    }
}
