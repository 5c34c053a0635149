using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining the boundary selection of a shape.</summary>
    public class PropertyShapeBoundarySelection: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyShapeBoundarySelection(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Controls whether the expression specified in <see cref="Formula"/> should be interpreted as a formula.</summary>
        /// <remarks>If <c>false</c>, the expression only contains a field name.</remarks>
        public bool IsFormula
        {
            get
            {
                // Only the exact text "True" reads as true; "true", "1" and an empty string all
                // read as false.
                return GetProperty("IsFormula") == "True";
            }
            set
            {
                // Writes "True" or "False" so that the getter's exact comparison round-trips.
                SetProperty("IsFormula", value ? "True" : "False");
            }
        }

        /// <summary>Specifies either a field name or a formula, depending on the value of <see cref="IsFormula"/>.</summary>
        public String Formula
        {
            get
            {
                // Interpreted as a field name or a formula according to IsFormula.
                return GetProperty("Formula");
            }
            set
            {
                SetProperty("Formula", value);
            }
        }

        /// <summary>Rectangle of the boundary selection.</summary>
        public PropertyRectBase Rect
        {
            get
            {
                // A new wrapper is created on each access, over the same "Rect" child.
                return new PropertyRectBase(GetObject("Rect", true));
            }
        }
    }
}
