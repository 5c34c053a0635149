using System;
using System.Linq;

namespace evrilix.ListLabel23.Dom 
{
    /// <summary>
    /// Represents a report designer rectangle object with horzintal and vertical position and adjustment, behaviour and rotation
    /// </summary>
    public class ObjectRectangle : ObjectBase
    {
        /// <summary>
        /// Adds a rectangle object to the collection
        /// </summary>
        /// <param name="objectCollection"></param>
        public ObjectRectangle(CollectionObjectBases objectCollection)
            : this(objectCollection, objectCollection.Count)
        { }
        /// <summary>
        /// Adds a rectangle object to the collection at a given index
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        public ObjectRectangle(CollectionObjectBases objectCollection, int index)
            : base("Rectangle", objectCollection, index)
        { }

        /// <summary>
        /// Wraps an existing native item under the engine type name "Rectangle".
        /// </summary>
        internal ObjectRectangle(DomItem item)
            : base("Rectangle", item)
        { }
        

        /// <summary>
        /// Modifier to change the rectangles and ellipses appearance (square, round...)
        /// </summary>
        public string Rounding
        {
            get
            {
                return GetProperty("Rounding");
            }
            set
            {
                SetProperty("Rounding", value);
            }
        }

        /// <summary>
        /// To specify or to get gradient settings for this object
        /// </summary>
        public PropertyFillingExt Filling
        {
            get
            {
                // Each access creates a fresh wrapper, and no Filling instance is cached.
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
                // The rectangle exposes the rectangle-frame wrapper rather than the plain
                // PropertyFrame used by lines.
                return new PropertyRectangleFrame(GetObject("Frame"));
            }
        }

        /// <summary>
        /// To specify, get or remove a shadow setting for this object
        /// </summary>
        public PropertyShadow Shadow
        {
            get
            {
                // Throws if the engine has no Shadow sub-object, because GetObject is called in
                // its throwing form.
                return new PropertyShadow(GetObject("Shadow"));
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
