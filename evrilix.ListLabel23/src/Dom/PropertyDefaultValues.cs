using evrilix.ListLabel23.Dom;

namespace evrilix.ListLabel23.Dom
{
    ///<summary>Class for setting default values for an element</summary>
    public class PropertyDefaultValues: DomItem
    {
        ///<summary>Should not be called manually.</summary>
        internal PropertyDefaultValues(DomItem item) : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Do the default values affect all map types (false = only current map type; true = all map types)?</summary>
        public bool All
        {
            get
            {
                // Only the exact text "True" reads as true, so any other stored value means only
                // the current map type.
                return GetProperty("All") == "True";
            }
            set
            {
                // Writes "True" or "False" to match the getter.
                SetProperty("All", value ? "True" : "False");
            }
        }

        /// <summary>Value for inserting.</summary>
        public string Data
        {
            get
            {
                // The value is passed through as a string.
                return GetProperty("Data");
            }
            set
            {
                SetProperty("Data", value);
            }
        }
    }
}
