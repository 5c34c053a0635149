using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Input object to capture character "DefaultValueText"
    /// </summary>
    public class ObjectInputEdit : ObjectInputBase
    {
        /// <summary>
        /// 
        /// </summary>
        /// <param name="objectCollection"></param>
        public ObjectInputEdit(CollectionObjectBases objectCollection)
            : base(objectCollection)
        {
            // The base constructor has already inserted the object, so this write marks the new
            // native input as an edit field.
            SetProperty("InputObjectType", "0");
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        public ObjectInputEdit(CollectionObjectBases objectCollection, int index)
            : base(objectCollection, index)
        {
            // Same as the other constructor: the object is inserted first, and then its type is
            // set to "0".
            SetProperty("InputObjectType", "0");
        }

        /// <summary>
        /// Does not write InputObjectType. It trusts the existing native item to be an edit field
        /// already.
        /// </summary>
        internal ObjectInputEdit(DomItem item)
            : base(item)
        { }

        /// <summary>
        /// Text alignment
        /// </summary>
        public string Alignment
        {
            get
            {
                return GetProperty("Alignment");
            }
            set
            {
                SetProperty("Alignment", value);
            }
        }

        /// <summary>
        /// Default value of edit box
        /// </summary>
        public string DefaultValue
        {
            get
            {
                // The wrapper property DefaultValue maps to the native name DefaultValueText.
                return GetProperty("DefaultValueText");
            }
            set
            {
                SetProperty("DefaultValueText", value);
            }
        }

        /// <summary>
        /// Determines if a named property exists
        /// </summary>
        /// <param name="propertyName">Property that should be checked</param>
        /// <returns>Property exists: true or false</returns>
        public override bool PropertyExists(string propertyName)
        {
            // Reports the wrapper alias as existing. Without this, GenerateCode and CopyFrom would
            // skip DefaultValue, because the engine knows only DefaultValueText.
            if (propertyName == "DefaultValue")
                return true;
            
            return base.PropertyExists(propertyName);
        }

        /// <summary>
        /// Name of field (database column name) for value storage
        /// </summary>
        public string FieldName
        {
            get
            {
                return GetProperty("FieldName");
            }
            set
            {
                SetProperty("FieldName", value);
            }
        }

        /// <summary>
        /// To specify or to get the Backstyle (also called filling) for this Object
        /// </summary>
        public PropertyFilling Filling
        {
            get
            {
                // A new wrapper is built on each access.
                return new PropertyFilling(GetObject("Filling"));
            }
        }

        /// <summary>
        /// Font to be used for input
        /// </summary>
        public PropertyFontExt Font
        {
            get
            {
                return new PropertyFontExt(GetObject("Font"));
            }
        }

        /// <summary>
        /// To specify or to get the Framestyle for this Object
        /// </summary>
        public PropertyRectangleFrame Frame
        {
            get
            {
                return new PropertyRectangleFrame(GetObject("Frame"));
            }
        }

        /// <summary>
        /// Defines input as multiline input
        /// </summary>
        public string Multiline
        {
            get
            {
                return GetProperty("Multiline");
            }
            set
            {
                SetProperty("Multiline", value);
            }
        }

        /// <summary>
        /// If TRUE forces user to input
        /// </summary>
        public string NeedInput
        {
            get
            {
                return GetProperty("NeedInput");
            }
            set
            {
                SetProperty("NeedInput", value);
            }
        }

        /// <summary>
        /// Input object
        /// </summary>
        public PropertyInputEditVerification Verification
        {
            get
            {
                // A new wrapper is built on each access.
                return new PropertyInputEditVerification(GetObject("Verification"));
            }
        }
    }
}
