using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining the elements and settings of checkboxes.</summary>
    public class PropertyCheckboxDefinition: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        public PropertyCheckboxDefinition(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Controls the checkbox alignment.</summary>
        public String Alignment
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("Alignment");
            }
            set
            {
                SetProperty("Alignment", value);
            }
        }

        /// <summary>Source for the checkboxes contents.</summary>
        public String Contents
        {
            get
            {
                // Source expression, stored unchanged.
                return GetProperty("Contents");
            }
            set
            {
                SetProperty("Contents", value);
            }
        }

        /// <summary>Checkbox size.</summary>
        public String Size
        {
            get
            {
                // The size is kept as a string.
                return GetProperty("Size");
            }
            set
            {
                SetProperty("Size", value);
            }
        }

        /// <summary>Class for specifying the check box design to be used.</summary>
        public PropertyCheckboxDesign Design
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyCheckboxDesign(GetObject("Design", true));
            }
        }
    }
}
