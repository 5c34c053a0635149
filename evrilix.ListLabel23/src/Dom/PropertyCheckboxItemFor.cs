using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for specifying information on a checkbox design element.</summary>
    public class PropertyCheckboxItemFor: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyCheckboxItemFor(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Source for the check box content representation.</summary>
        public String Contents
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("Contents");
            }
            set
            {
                SetProperty("Contents", value);
            }
        }

        /// <summary>Class for specifying information about an item drawing in checkbox design with external drawings.</summary>
        public PropertyDrawingContents External
        {
            get
            {
                // A new drawing wrapper is returned on each access, used for external drawings.
                return new PropertyDrawingContents(GetObject("External", true));
            }
        }

        /// <summary>Class for specifying information about an item drawing in checkbox design with named design resources.</summary>
        public PropertyCheckboxItemForResource Resource
        {
            get
            {
                // A new wrapper is returned on each access, used for named design resources.
                return new PropertyCheckboxItemForResource(GetObject("Resource", true));
            }
        }
    }
}
