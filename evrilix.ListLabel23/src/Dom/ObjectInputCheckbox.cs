using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Input object to capture character "DefaultValueBool" 
    /// </summary>
    public class ObjectInputCheckbox : ObjectInputBase
    {
        /// <summary>
        /// 
        /// </summary>
        /// <param name="objectCollection"></param>
        public ObjectInputCheckbox(CollectionObjectBases objectCollection)
            : base(objectCollection)
        {
            // Marks the newly inserted native input as a checkbox, "1".
            SetProperty("InputObjectType", "1");
        }
        
        /// <summary>
        /// 
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        public ObjectInputCheckbox(CollectionObjectBases objectCollection, int index)
            : base(objectCollection, index)
        {
            // As in the other constructor, the type is written only after insertion.
            SetProperty("InputObjectType", "1");
        }

        /// <summary>
        /// Does not write InputObjectType. It relies on the existing native item.
        /// </summary>
        internal ObjectInputCheckbox(DomItem item)
            : base(item)
        { }

        /// <summary>
        /// Input object
        /// </summary>
        public string CheckboxType
        {
            get
            {
                return GetProperty("CheckboxType");
            }
            set
            {
                SetProperty("CheckboxType", value);
            }
        }

        /// <summary>
        /// Input object
        /// </summary>
        public string DefaultValue
        {
            get
            {
                // DefaultValue maps to the native DefaultValueBool.
                return GetProperty("DefaultValueBool");
            }
            set
            {
                SetProperty("DefaultValueBool", value);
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
        /// To specify or to get the Framestyle for this Object
        /// </summary>
        public PropertyRectangleFrame Frame
        {
            get
            {
                // A new wrapper is built on each access.
                return new PropertyRectangleFrame(GetObject("Frame"));
            }
        }
    }
}
