
namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for specifying the check box design to be used.</summary>
    public class PropertyCheckboxDesign: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyCheckboxDesign(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Class that specifies information about the <c>false</c> checkbox element.</summary>
        public PropertyCheckboxItemFor ItemForFalse
        {
            get
            {
                // The underlying property names end in capitals ("ItemForFALSE") while the C#
                // members use mixed case.
                return new PropertyCheckboxItemFor(GetObject("ItemForFALSE", true));
            }
        }

        /// <summary>Class that specifies information about the <c>NULL</c> checkbox element.</summary>
        public PropertyCheckboxItemFor ItemForNull
        {
            get
            {
                // Underlying property "ItemForNULL".
                return new PropertyCheckboxItemFor(GetObject("ItemForNULL", true));
            }
        }

        /// <summary>Class that specifies information about the <c>true</c> checkbox element.</summary>
        public PropertyCheckboxItemFor ItemForTrue
        {
            get
            {
                // Underlying property "ItemForTRUE".
                return new PropertyCheckboxItemFor(GetObject("ItemForTRUE", true));
            }
        }
    }
}
