
namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining a horizontal axis.</summary>
    public class PropertyShapeXAxis: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyShapeXAxis(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Coordinate labels of the horizontal axis.</summary>
        public PropertyChartLabelCoordinate CoordinateLabel
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyChartLabelCoordinate(GetObject("CoordinateLabel", true));
            }
        }

        /// <summary>Placement of the coordinate labels.</summary>
        public CoordinateLabelPlacement CoordinateLabelPlacement
        {
            get
            {
                // A new wrapper is returned on each access, over the "CoordinateLabelPlacement"
                // child.
                return new CoordinateLabelPlacement(GetObject("CoordinateLabelPlacement", true));
            }
        }

        /// <summary>Horizontal axis' filter option.</summary>
        public bool Filter
        {
            get
            {
                // Only the exact text "True" reads as true.
                return GetProperty("Filter") == "True";
            }
            set
            {
                // Writes "True" or "False" to match the getter.
                SetProperty("Filter", value ? "True" : "False");
            }
        }

        /// <summary>Styling options for the axis label (font, alignment, etc.).</summary>
        /// <remarks>Same as <see cref="PropertyShapeYAxis.Value"/> for the Y axis.</remarks>
        public PropertyChartLabel Label
        {
            get
            {
                // A new label wrapper is returned on each access.
                return new PropertyChartLabel(GetObject("Label", true));
            }
        }

        /// <summary>Shape attribute used for the axis.</summary>
        public string ShapeAttribute
        {
            get
            {
                // Attribute name, passed through unchanged.
                return GetProperty("ShapeAttribute");
            }
            set
            {
                SetProperty("ShapeAttribute", value);
            }
        }

        /// <summary>Formula for the axis value.</summary>
        public string Value
        {
            get
            {
                // Formula text, stored unchanged.
                return GetProperty("Value");
            }
            set
            {
                SetProperty("Value", value);
            }
        }
    }
}
