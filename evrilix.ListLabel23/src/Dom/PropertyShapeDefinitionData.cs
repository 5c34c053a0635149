
namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class that specifies the data of a shape definition.</summary>
    public class PropertyShapeDefinitionData: PropertyShapeItemBase
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyShapeDefinitionData(DomItem item)
            : base(item)
        {
        }

        /// <summary>Controls whether the shape is centered.</summary>
        public string Centered
        {
            get
            {
                // Kept as a string rather than a bool, unlike IsFormula.
                return GetProperty("Centered");
            }
            set
            {
                SetProperty("Centered", value);
            }
        }

        /// <summary>Boundary selection of the shape.</summary>
        public PropertyShapeBoundarySelection BoundarySelection
        {
            get
            {
                // A new wrapper is returned on each access, over the "BoundarySelection" child.
                return new PropertyShapeBoundarySelection(GetObject("BoundarySelection", true));
            }
        }
    }
}
