using System;
using System.Linq;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Used internally only
    /// </summary>
    public class ObjectDrawing : ObjectBase
    {
        /// <summary>
        /// Used internally only
        /// </summary>
        /// <param name="objectCollection"></param>
        public ObjectDrawing(CollectionObjectBases objectCollection)
            : this(objectCollection, objectCollection.Count)
        { }
        
        /// <summary>
        /// Used internally only
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        public ObjectDrawing(CollectionObjectBases objectCollection, int index)
            : base("Drawing", objectCollection, index)
        { }

        /// <summary>
        /// Wraps an existing native item under the engine type name "Drawing".
        /// </summary>
        internal ObjectDrawing(DomItem item)
            : base("Drawing", item)
        { }
        

        /// <summary>
        /// Access to the frame class, defining the corners of the object frame
        /// </summary>
        public PropertyFrame Frame
        {
            get
            {
                // A new wrapper is built on each access.
                return new PropertyFrame(GetObject("Frame"));
            }
        }

        /// <summary>
        /// Used internally only
        /// </summary>
        public PropertyDrawingContents Source
        {
            get
            {
                // Each access wraps the native Source sub-object anew.
                return new PropertyDrawingContents(GetObject("Source"));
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
