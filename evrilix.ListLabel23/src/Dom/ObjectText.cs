using System;
using System.Linq;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Represents a report designer text object 
    /// </summary>
    public class ObjectText : ObjectBase
    {
        /// <summary>
        /// Adds a text object to the collection
        /// </summary>
        /// <param name="objectCollection"></param>
        public ObjectText(CollectionObjectBases objectCollection)
            : this(objectCollection, objectCollection.Count)
        { }
        /// <summary>
        /// Adds a text object to the collection at a given index
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        public ObjectText(CollectionObjectBases objectCollection, int index)
            : base("Text", objectCollection, index)
        { }

        /// <summary>
        /// Wraps an existing native item under the engine type name "Text".
        /// </summary>
        internal ObjectText(DomItem item)
            : base("Text", item)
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
        /// Set this modifier to force bottom ande line adjustment in this object
        /// </summary>
        public string BottomAligned
        {
            get
            {
                return GetProperty("BottomAligned");
            }
            set
            {
                SetProperty("BottomAligned", value);
            }
        }

        /// <summary>
        /// Cached for the wrapper's lifetime, so every Paragraphs access returns the same
        /// collection instance.
        /// </summary>
        private CollectionParagraphs paragraphCollection;
        
        /// <summary>
        /// Access to the collection of paragraphs within this object
        /// </summary>
        public CollectionParagraphs Paragraphs
        {
            get
            {
                // The native collection is fetched and its list is initialised only on first
                // access. Later reads reuse that list.
                if (paragraphCollection == null)
                {
                    paragraphCollection = new CollectionParagraphs(GetObject("Paragraphs"));
                    // InitializeList runs once per wrapper. A fresh ObjectText wrapper is needed
                    // to see changes made through another wrapper.
                    paragraphCollection.InitializeList();
                }
                return paragraphCollection;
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
        /// To specify or to get the Backstyle (also called filling) for this Object
        /// </summary>
        public PropertyFilling Filling
        {
            get
            {
                // Text objects use the plain PropertyFilling, not the extended filling used by
                // shapes.
                return new PropertyFilling(GetObject("Filling"));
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
        /// Link URL to hyperlink
        /// </summary>
        public string LinkUrl
        {
            get
            {
                // Objects without hyperlink support read as an empty string instead of throwing.
                try
                {
                    return GetProperty("LinkUrl");
                }
                catch (LL_InvalidOperation_Exception) { return string.Empty; }
                catch (LL_UnknownProperty_Exception) { return string.Empty; }
            }
            set
            {
                try
                {
                    // Writes are ignored on objects that reject this property.
                    SetProperty("LinkUrl", value);
                }
                catch (LL_InvalidOperation_Exception) { }
                catch (LL_UnknownProperty_Exception) { }
            }
        }
        
    }   
}
