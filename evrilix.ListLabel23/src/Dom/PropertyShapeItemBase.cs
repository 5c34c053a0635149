using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Base class</summary>
    public abstract class PropertyShapeItemBase: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyShapeItemBase(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Should not be called manually.</summary>
        internal PropertyShapeItemBase(ListLabel parent, IntPtr handle)
            : base(parent, handle)
        {
        }

        /// <summary>Condition for using the element</summary>
        public String Condition
        {
            get
            {
                // Condition formula text, stored unchanged.
                return GetProperty("Condition");
            }
            set
            {
                SetProperty("Condition", value);
            }
        }

        /// <summary>File name of the element</summary>
        public String FileName
        {
            get
            {
                // The underlying property is "Filename" with a lowercase n, unlike "FileName" in
                // PropertyReportSection.
                return GetProperty("Filename");
            }
            set
            {
                SetProperty("Filename", value);
            }
        }

        /// <summary>Name of the element</summary>
        public String Name
        {
            get
            {
                // The name is passed through as given.
                return GetProperty("Name");
            }
            set
            {
                SetProperty("Name", value);
            }
        }

        /// <summary>Background properties of the element</summary>
        public PropertyShapeBackground Background
        {
            get
            {
                // A new wrapper is returned on each access, over the "Background" child.
                return new PropertyShapeBackground(GetObject("Background", true));
            }
        }

        /// <summary>Border properties of the element</summary>
        public PropertyRectangleFrame Frame
        {
            get
            {
                // A new frame wrapper is returned on each access.
                return new PropertyRectangleFrame(GetObject("Frame", true));
            }
        }
    }
}
