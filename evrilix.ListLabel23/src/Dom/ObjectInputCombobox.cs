using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Input object to capture character "DefaultValueText" 
    /// </summary>
    public class ObjectInputCombobox : ObjectInputBase
    {
        /// <summary>
        /// 
        /// </summary>
        /// <param name="objectCollection"></param>
        public ObjectInputCombobox(CollectionObjectBases objectCollection)
            : base(objectCollection)
        {
            // Marks the newly inserted native input as a combobox, "2".
            SetProperty("InputObjectType", "2");
        }
        
        /// <summary>
        /// 
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        public ObjectInputCombobox(CollectionObjectBases objectCollection, int index)
            : base(objectCollection, index)
        {
            // As in the other constructor, the type is written after insertion.
            SetProperty("InputObjectType", "2");
        }

        /// <summary>
        /// Does not write InputObjectType. It relies on the existing native item.
        /// </summary>
        internal ObjectInputCombobox(DomItem item)
            : base(item)
        { }

        /// <summary>
        /// Input object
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
        /// Input object
        /// </summary>
        public string Choices
        {
            get
            {
                // The raw choices string is passed through unchanged.
                return GetProperty("Choices");
            }
            set
            {
                SetProperty("Choices", value);
            }
        }

        /// <summary>
        /// Input object
        /// </summary>
        public string DefaultValue
        {
            get
            {
                // DefaultValue maps to the native DefaultValueText.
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
            // Reports the wrapper alias as existing, so GenerateCode and CopyFrom take DefaultValue.
            if (propertyName == "DefaultValue")
                return true;

            return base.PropertyExists(propertyName);
        }

        /// <summary>
        /// Input object
        /// </summary>
        public string Editable
        {
            get
            {
                // The raw string is passed to the engine, which interprets it.
                return GetProperty("Editable");
            }
            set
            {
                SetProperty("Editable", value);
            }
        }

        /// <summary>
        /// Input object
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
        /// To specify or to get the background for this Object
        /// </summary>
        public PropertyFilling Filling
        {
            get
            {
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
        /// Input object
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
    }
}
