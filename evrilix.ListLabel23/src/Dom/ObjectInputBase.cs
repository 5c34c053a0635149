using System;
using System.Linq;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Base class for input object types with common properties
    /// </summary>
    public abstract class ObjectInputBase : ObjectBase
    {
        /// <summary>
        /// Used internally
        /// </summary>
        /// <param name="objectCollection"></param>
        protected ObjectInputBase(CollectionObjectBases objectCollection)
            : this(objectCollection, objectCollection.Count)
        { }
        /// <summary>
        /// Used internally
        /// </summary>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        protected ObjectInputBase(CollectionObjectBases objectCollection, int index) 
            : base("Input", objectCollection, index)
        { }

        /// <summary>
        /// Wraps an existing native item under the shared engine type name "Input". The concrete
        /// kind is held in InputObjectType.
        /// </summary>
        internal ObjectInputBase(DomItem item)
            : base("Input", item)
        { }
        /// <summary>
        /// Input objects have no animations
        /// </summary>
        public new PropertyAnimation Animation{get{return null;}}

        /// <summary>
        /// Copies from input object of a different type
        /// </summary>
        /// <param name="source"></param>
        public override void CopyFrom(DomItem source)
        {
            // Only input objects qualify as a source. Any other type is rejected before any native
            // write.
            if (!(source is ObjectInputBase))
            {
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");
            }
            // Input objects of different wrapper types are converted first, so the generic
            // equal-type copy can then run.
            if (!(Helper.ObjectsAreOfEqualType(this, source)))
            {
                // The target is a new typed wrapper over this object's own handle. It does not
                // create a new native object.
                ObjectInputBase target;
                // The source's InputObjectType string decides the target type: "0" edit, "1"
                // checkbox, "2" combobox, "3" button.
                switch (source.GetProperty("InputObjectType"))
                {
                    case "0":
                        //Transfer to edit
                        target = new ObjectInputEdit(this);
                        break;
                    case "1":
                        //Transfer to checkbox
                        target = new ObjectInputCheckbox(this);
                        break;
                    case "2":
                        //Transfer to combobox
                        target = new ObjectInputCombobox(this);
                        break;
                    case "3":
                        //Transfer to button
                        target = new ObjectInputButton(this);
                        // The type is set to button before Action is read from the target, so the
                        // button's Action is available to receive the action type.
                        target.SetProperty("InputObjectType", "3");
                        (target as ObjectInputButton).Action.ActionType = (source as ObjectInputButton).Action.ActionType;
                        break;
                    default:
                        // An unrecognised type string aborts the copy before anything else is
                        // written to this object.
                        throw new LL_InvalidOperation_Exception("Invalid InputObjectType");
                }
                // The native kind is switched to match the source before properties are copied, so
                // the target's properties exist.
                target.SetProperty("InputObjectType", source.GetProperty("InputObjectType"));

                //Copy item properties
                target.CopyFrom(source);
                // Returns so that base.CopyFrom does not run a second time with mismatched types.
                return;
            }
            // Same wrapper types, so the generic reflection-based copy applies.
            base.CopyFrom(source);           
        }

        /// <summary>
        /// Input object
        /// The text appears below a form field if this is under the mouse. As soon as the mouse moves away the text is hidden again. (WebDesigner only)
        /// </summary>
        public string Tooltip
        {
            get
            {
                return GetProperty("Tooltip");
            }
            set
            {
                SetProperty("Tooltip", value);
            }
        }

        /// <summary>
        /// Input object
        /// </summary>
        public string Uneditable
        {
            get
            {
                try
                {
                    // Only unknown-property errors are swallowed here. Other engine errors still
                    // propagate.
                    return GetProperty("Uneditable");
                }
                catch (LL_UnknownProperty_Exception) { return string.Empty; }
            }
            set
            {
                try
                {
                    SetProperty("Uneditable", value);
                }
                catch (LL_UnknownProperty_Exception) { }
            }
        }
    }
}
