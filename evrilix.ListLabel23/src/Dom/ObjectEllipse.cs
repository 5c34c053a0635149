using System;
using System.Linq;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Represents a report designer ellipse object with horzintal and vertical position and adjustment, behaviour and rotation
    /// </summary>
    public class ObjectEllipse : ObjectBase
    {
        /// <summary>
        /// Adds an ellipse object to the collection
        /// </summary>
        /// <param name="objectCollection"></param>
        public ObjectEllipse(CollectionObjectBases objectCollection)
            : this(objectCollection, objectCollection.Count)
        { }
        /// <summary>
        /// Adds an ellipse object to the collection at a given index
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        public ObjectEllipse(CollectionObjectBases objectCollection, int index)
            : base("Ellipse", objectCollection, index)
        { }

        /// <summary>
        /// Wraps an existing native item under the engine type name "Ellipse".
        /// </summary>
        internal ObjectEllipse(DomItem item)
            : base("Ellipse", item)
        { }
        /// <summary>
        /// Set this property TRUE to draw a circle (ellipse object only)
        /// </summary>
        public string Circle
        {
            get
            {
                // This property exists only for ellipses. CopyFrom checks PropertyExists before
                // writing such properties, so it is skipped when the target lacks it.
                return GetProperty("Circle");
            }
            set
            {
                SetProperty("Circle", value);
            }
        }

        /// <summary>
        /// To specify or to get gradient settings for this object
        /// </summary>
        public PropertyFillingExt Filling
        {
            get
            {
                // A new wrapper is built on each access.
                return new PropertyFillingExt(GetObject("Filling"));
            }
        }

        /// <summary>
        /// To specify or to get the Framestyle for this Object
        /// </summary>
        public PropertyRectangleFrame Frame
        {
            get
            {
                // Uses the same rectangle-frame wrapper type as ObjectRectangle.
                return new PropertyRectangleFrame(GetObject("Frame"));
            }
        }
        /// <summary>
        /// Whether the table / object should be displayed as picture or as original object type in the WebDesigner.
        /// </summary>
        public string ExportAsPicture
        {
            get
            {
                return GetProperty("ExportAsPicture");
            }
            set
            {
                SetProperty("ExportAsPicture", value);
            }
        }
    }
}
