using System;
using System.Linq;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Represents a generic interface for a report designer object
    /// </summary>
    public class ObjectLine : ObjectBase
    {
        /// <summary>
        /// Adds a line to the object collection
        /// </summary>
        /// <param name="objectCollection"></param>
        public ObjectLine(CollectionObjectBases objectCollection)
            : this(objectCollection, objectCollection.Count)
        { }
        
        /// <summary>
        /// Adds a line to the object collection at a given index
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        public ObjectLine(CollectionObjectBases objectCollection, int index)
            : base("Line", objectCollection, index)
        { }

        /// <summary>
        /// Wraps an existing native item as a line. The type string passed to the base must match
        /// the engine's name "Line".
        /// </summary>
        internal ObjectLine(DomItem item)
            : base("Line", item)
        { }
        

        /// <summary>
        /// Color of the line
        /// </summary>
        public string Color
        {
            get
            {
                // Every line property is a raw string and is passed to the engine unchanged.
                return GetProperty("Color");
            }
            set
            {
                SetProperty("Color", value);
            }
        }

        /// <summary>
        /// Gets or sets the direction of the line
        /// </summary>
        public string LineDirection
        {
            get
            {
                return GetProperty("LineDirection");
            }
            set
            {
                SetProperty("LineDirection", value);
            }
        }

        /// <summary>
        /// Gets or sets the Linetype for the line
        /// </summary>
        public string LineType
        {
            get
            {
                return GetProperty("LineType");
            }
            set
            {
                SetProperty("LineType", value);
            }
        }

        /// <summary>
        /// Gets or sets the linewidth. Currently only width 1 is supported, any other value is saved as width 0
        /// </summary>
        public string Width
        {
            get
            {
                return GetProperty("Width");
            }
            set
            {
                // The value is passed through unchanged. Any restriction on allowed widths is
                // applied by the engine.
                SetProperty("Width", value);
            }
        }

        /// <summary>
        /// Gets access to the frame class, defining the corners of the object frame
        /// </summary>
        public PropertyFrame Frame
        {
            get
            {
                // A new wrapper is built on each access. Changes made through it go straight to
                // the native Frame object.
                return new PropertyFrame(GetObject("Frame"));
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
