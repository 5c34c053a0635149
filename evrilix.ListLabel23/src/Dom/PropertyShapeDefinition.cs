
namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining a shape element: the projection, the shape data and the collections of foreground and background shapes.</summary>
    public class PropertyShapeDefinition: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyShapeDefinition(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Definition of the projection to be used.</summary>
        public string Projection
        {
            get
            {
                // The projection definition is passed through as a string.
                return GetProperty("Projection");
            }
            set
            {
                SetProperty("Projection", value);
            }
        }

        /// <summary>Data of the shape definition.</summary>
        public PropertyShapeDefinitionData Data
        {
            get
            {
                // A new wrapper is returned on every access, and each one refers to the same
                // underlying "Data" child.
                return new PropertyShapeDefinitionData(GetObject("Data", true));
            }
        }

        /// <summary>Collection of shapes to display in front of the shapes.</summary>
        public ForegroundShapes ForegroundShapes
        {
            get
            {
                // Not cached: each access creates a new ForegroundShapes, so that wrapper's cached
                // Items list is lost between reads.
                return new ForegroundShapes(GetObject("ForegroundShapes", true));
            }
        }

        /// <summary>Collection of shapes to display behind the shapes.</summary>
        public BackgroundShapes BackgroundShapes
        {
            get
            {
                // Same as ForegroundShapes: a new wrapper, with an empty cache, is created on
                // every access.
                return new BackgroundShapes(GetObject("BackgroundShapes", true));
            }
        }
    }
}
