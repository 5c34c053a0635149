using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for specifying information on a checkbox design element (type Design Resource).</summary>
    public class PropertyCheckboxItemForResource: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyCheckboxItemForResource(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Design component name.</summary>
        public String Contents
        {
            get
            {
                // Component name, passed through unchanged.
                return GetProperty("Contents");
            }
            set
            {
                SetProperty("Contents", value);
            }
        }

        /// <summary>Frame color of standard template.</summary>
        public String FrameColor
        {
            get
            {
                // Color text, passed through unchanged.
                return GetProperty("FrameColor");
            }
            set
            {
                SetProperty("FrameColor", value);
            }
        }

        /// <summary>Icon color of standard template.</summary>
        public String IconColor
        {
            get
            {
                // Color text, passed through unchanged.
                return GetProperty("IconColor");
            }
            set
            {
                SetProperty("IconColor", value);
            }
        }
    }
}
