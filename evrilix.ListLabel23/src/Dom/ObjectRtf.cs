using System;
using System.Linq;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Represents a report designer text object 
    /// </summary>
    public class ObjectRtf : ObjectBase
    {
        /// <summary>
        /// Adds a text object to the collection
        /// </summary>
        /// <param name="objectCollection"></param>
        public ObjectRtf(CollectionObjectBases objectCollection)
            : this(objectCollection, objectCollection.Count)
        { }
        /// <summary>
        /// Adds a text object to the collection at a given index
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        public ObjectRtf(CollectionObjectBases objectCollection, int index)
            : base("RTFText", objectCollection, index)
        { }

        /// <summary>
        /// The engine type name is "RTFText", not the class name. Both constructors must pass this
        /// exact string.
        /// </summary>
        internal ObjectRtf(DomItem item)
            : base("RTFText", item)
        { }
        

        /// <summary>
        /// Allow or block a page to break
        /// </summary>
        public string AllowPageBreak
        {
            get
            {
                return GetProperty("AllowPageBreak");
            }
            set
            {
                SetProperty("AllowPageBreak", value);
            }
        }

        /// <summary>
        /// Direction of the text within the object
        /// </summary>
        public string Direction
        {
            get
            {
                return GetProperty("Direction");
            }
            set
            {
                SetProperty("Direction", value);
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

        /// <summary>
        /// Access to the frame class, defining the corners of the object frame
        /// </summary>
        public PropertyFrame Frame
        {
            get
            {
                return new PropertyFrame(GetObject("Frame"));
            }
        }

        /// <summary>
        /// Access to the Source Object class containing properties and methodes for doing something
        /// </summary>
        public PropertyRtfSource Source
        {
            get
            {
                // A new wrapper is built on each access.
                return new PropertyRtfSource(GetObject("Source"));
            }
        }        

        /// <summary>
        /// Links the source of the RTF text to a master object
        /// </summary>
        public void SourceLinkTo(ObjectRtf parentObject)
        {
            // The link is stored by the master's UUID, so the master must already exist in the
            // layout.
            this.SourceLinkUUID = parentObject.UUID;
        }
        /// <summary>
        /// removes the link from the source of the RTF text to a master object
        /// </summary>
        public void SourceUnlink()
        {
            // An empty UUID removes the source link.
            this.SourceLinkUUID = string.Empty;
        }

        /// <summary>
        /// Link RTF text with SourceLinkUUID of input object
        /// </summary>
        internal string SourceLinkUUID
        {
            set
            {
                // Write-only. CopyFrom and GenerateCode skip properties that cannot be read, so
                // this link is neither copied nor exported.
                SetProperty("SourceLinkUUID", value);
            }
        }
    }   
}
