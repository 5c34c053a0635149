using System;
using System.Linq;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Represents a report designer barcode object with horzintal and vertical position and adjustment, behaviour and rotation
    /// </summary>
    public class ObjectBarcode : ObjectBase
    {
        /// <summary>
        /// Adds a barcode object to the collection
        /// </summary>
        /// <param name="objectCollection"></param>
        public ObjectBarcode(CollectionObjectBases objectCollection)
            : this(objectCollection, objectCollection.Count)
        { }
        /// <summary>
        /// Adds a barcode object to the collection at a given index
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        public ObjectBarcode(CollectionObjectBases objectCollection, int index)
            : base("Barcode", objectCollection, index)
        { }

        /// <summary>
        /// Wraps an existing native item under the engine type name "Barcode".
        /// </summary>
        internal ObjectBarcode(DomItem item)
            : base("Barcode", item)
        { }
        

        /// <summary>
        /// Specifies the ratio of narrow and wide bars.
        /// </summary>
        public string BarRatio
        {
            get
            {
                return GetProperty("BarRatio");
            }
            set
            {
                SetProperty("BarRatio", value);
            }
        }

        /// <summary>
        /// Color of the bars.
        /// </summary>
        public string BarColor
        {
            get
            {
                return GetProperty("BarColor");
            }
            set
            {
                SetProperty("BarColor", value);
            }
        }


        /// <summary>
        /// Access to the collection of columns within the barcode object only in a fixed size.
        /// </summary>
        public PropertyFixedBarOptions FixedBarOptions
        {
            get
            {
                // A new wrapper is built on each access.
                return new PropertyFixedBarOptions(GetObject("FixedBarOptions"));
            }
        }

        /// <summary>
        /// Text direction if WithText = TRUE
        /// </summary>
        public string Direction
        {
            get
            {
                // The value is passed through unchanged. The summary ties it to WithText.
                return GetProperty("Direction");
            }
            set
            {
                SetProperty("Direction", value);
            }
        }


        /// <summary>
        /// Font for the barcode if WithText = TRUE
        /// </summary>
        public PropertyFontExt Font
        {
            get
            {
                // Barcodes use the extended font wrapper.
                return new PropertyFontExt(GetObject("Font"));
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
        /// Description of the barcode data source fields and contens to YES.
        /// </summary>
        public PropertyBarcodeSource Source
        {
            get
            {
                // Each access wraps the native Source sub-object anew.
                return new PropertyBarcodeSource(GetObject("Source"));
            }
        }

        /// <summary>
        /// Preference in size for specified device
        /// </summary>
        public PropertyMatchDevicePixel MatchDevicePixel
        {
            get
            {
                // A new wrapper is built on each access.
                return new PropertyMatchDevicePixel(GetObject("MatchDevicePixel"));
            }
        }

        /// <summary>
        /// Use default size when using TARGET_DEVICE or TARGET_PRINTER codepages
        /// </summary>
        public string UseDefSize
        {
            get
            {
                return GetProperty("UseDefSize");
            }
            set
            {
                SetProperty("UseDefSize", value);
            }
        }

        /// <summary>
        /// Caption text and so on...
        /// </summary>
        public string WithText
        {
            get
            {
                return GetProperty("WithText");
            }
            set
            {
                SetProperty("WithText", value);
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
