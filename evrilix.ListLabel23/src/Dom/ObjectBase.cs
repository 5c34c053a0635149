using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Represents a generic interface for a report designer object
    /// </summary>
    public class ObjectBase : DomItem
    {
        /// <summary>
        /// Used internally to create an object based on an existing objectcollection
        /// </summary>
        /// <param name="objType"></param>
        /// <param name="objectCollection"></param>
        /// <param name="index"></param>
        protected ObjectBase(string objType, CollectionObjectBases objectCollection, int index)
        {
            // The native object is created first. This wrapper then adopts its handle and parent
            // before it is inserted into the collection.
            DomItem item = objectCollection.NewItem(index, objType);
            domHandle = item.Handle;
            internalParentComponent = item.Parent;
            // The collection stores this typed wrapper, not the plain item returned by NewItem, at
            // the same index.
            objectCollection.Insert(index, this);
            this.InternalObjectType = objType;
        }
        /// <summary>
        /// Wraps an item that already exists. Nothing is created in the native layout.
        /// </summary>
        internal ObjectBase(string objectType, DomItem item)
            : base(item.Parent, item.Handle)
        {
            this.InternalObjectType = objectType;
        }
        /// <summary>
        /// Adds or removes a page break before this object's frame
        /// </summary>
        public string BreakBefore
        {
            get
            {
                // Objects that do not support this property read as an empty string instead of
                // throwing.
                try
                {
                    return GetProperty("BreakBefore");
                }
                catch (LL_InvalidOperation_Exception) { return string.Empty; }
                catch (LL_UnknownProperty_Exception) { return string.Empty; }
            }
            set
            {
                // Writes to objects without this property are silently ignored.
                try
                {
                    SetProperty("BreakBefore", value);
                }
                catch (LL_InvalidOperation_Exception) { }
                catch (LL_UnknownProperty_Exception) { }
            }
        }

        /// <summary>
        /// Condition for printing this object
        /// </summary>
        public string Condition
        {
            get
            {
                try
                {
                    return GetProperty("Condition");
                }
                catch (LL_InvalidOperation_Exception) { return string.Empty; }
                catch (LL_UnknownProperty_Exception) { return string.Empty; }
            }
            set
            {
                try
                {
                    SetProperty("Condition", value);
                }
                catch (LL_InvalidOperation_Exception) { }
                catch (LL_UnknownProperty_Exception) { }
            }
        }

        /// <summary>
        /// TRUE, if the label definded by Bookmark or IndexBookmark should be printed when this object is issued.
        /// </summary>
        public string IssueCondition
        {
            get
            {
                try
                {
                    return GetProperty("IssueCondition");
                }
                catch (LL_InvalidOperation_Exception) { return string.Empty; }
                catch (LL_UnknownProperty_Exception) { return string.Empty; }
            }
            set
            {
                try
                {
                    SetProperty("IssueCondition", value);
                }
                catch (LL_InvalidOperation_Exception) { }
                catch (LL_UnknownProperty_Exception) { }
            }
        }

        /// <summary>
        /// Determines if an object is locked or not in terms of designability
        /// </summary>
        public string Locked
        {
            get
            {
                try
                {
                    return GetProperty("Locked");
                }
                catch (LL_InvalidOperation_Exception) { return string.Empty; }
                catch (LL_UnknownProperty_Exception) { return string.Empty; }
            }
            set
            {
                try
                {
                    SetProperty("Locked", value);
                }
                catch (LL_InvalidOperation_Exception) { }
                catch (LL_UnknownProperty_Exception) { }
            }
        }

        /// <summary>
        /// Describes a label that represents a bookmark to be linked with this object
        /// </summary>
        public PropertyBookmark Bookmark
        {
            get
            {
                try
                {
                    // Each access builds a new wrapper. It is null only when the engine reports
                    // the sub-object as unknown.
                    return new PropertyBookmark(GetObject("Bookmark"));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Describes a label that represents a bookmark by index to be linked with this object
        /// </summary>
        public PropertyBookmark IndexBookmark
        {
            get
            {
                try
                {
                    return new PropertyBookmark(GetObject("IndexBookmark"));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Modifier for design-time ReadOnly state
        /// </summary>
        public string ReadOnly
        {
            get
            {
                // Unlike BreakBefore and Condition, this property lets engine errors propagate.
                return GetProperty("ReadOnly");
            }
            set
            {
                SetProperty("ReadOnly", value);
            }
        }

        /// <summary>
        /// Unique identification of the object
        /// </summary>
        internal string UUID
        {
            get
            {
                // Internal only. Other objects use it as the key when linking to this object.
                return GetProperty("UUID");
            }
        }

        /// <summary>
        /// Templated UUID
        /// </summary>
        public string TemplateUUID
        {
            get
            {
                return GetProperty("TemplateUUID");
            }
        }

        /// <summary>
        /// Linked object's UUID
        /// </summary>
        internal string LinkUUID
        {
            get
            {
                // An empty value means that no link is set. Unlink relies on this.
                return GetProperty("LinkUUID");
            }
            set
            {
                SetProperty("LinkUUID", value);
            }
        }

        /// <summary>
        /// The zero-based Layer ID this Object resides in - Object without Layers return 0.
        /// </summary>
        public int LayerId
        {
            get
            {
                // The native text is converted with Convert.ToInt32, so a non-numeric value throws
                // FormatException.
                return System.Convert.ToInt32(GetProperty("LayerID"));
            }
            set
            {
                SetProperty("LayerID", value.ToString());
            }
        }

        /// <summary>
        /// The zero-based Group ID this Object belongs to - Objects without group id return 0.
        /// </summary>
        public int GroupId
        {
            get
            {
                return System.Convert.ToInt32(GetProperty("GroupID"));
            }
            set
            {
                SetProperty("GroupID", value.ToString());
            }
        }

        /// <summary>
        /// Modifier for ShrinkModes
        /// </summary>
        internal int LinkMode
        {
            get
            {
                // Holds the combined flags written by the LinkTo overloads.
                return System.Convert.ToInt32(GetProperty("LinkMode"));
            }
            set
            {
                SetProperty("LinkMode", value.ToString());
            }
        }

        /// <summary>
        /// Name of table object or and RTF-Text
        /// </summary>
        public string Name
        {
            get
            {
                return GetProperty("Name");
            }
            set
            {
                SetProperty("Name", value);
            }
        }

        /// <summary>
        /// Determines whether the item is selected
        /// </summary>
        /// <remarks>Used internally only</remarks>
        public string Selected
        {
            get
            {
                return GetProperty("Selected");
            }
            set
            {
                SetProperty("Selected", value);
            }
        }

        /// <summary>
        /// Objecttype as string
        /// </summary>
        internal string ObjectType
        {
            get
            {
                return GetProperty("ObjectType");
            }
        }

        /// <summary>
        /// Only if ObjectType is "LLX" user defined type will be returned else empty string.
        /// </summary>
        internal string ObjectTypeLLX
        {
            get
            {
                // ObjectType is read from the engine on every access. Only "LLX" objects have the
                // extra property.
                if (ObjectType== "LLX")
                {
                    return GetProperty("ObjectTypeLLX");
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// Return position property
        /// </summary>
        public PropertyRect Position
        {
            get
            {
                return new PropertyRect(GetObject("Position"));
            }
        }

        /// <summary>
        /// Removes the vertical link relation
        /// </summary>
        public void Unlink()
        {
            // Only the link target is cleared. LinkMode keeps its last value.
            this.LinkUUID = string.Empty;
        }

        /// <summary>
        /// Links the vertical positon and size of current object to the parent
        /// </summary>
        public void LinkTo(ObjectBase parentObject)
        {
            // LinkMode is reset to 0, which replaces any flags set by an earlier LinkTo call.
            this.LinkUUID = parentObject.UUID;
            this.LinkMode = 0;
        }

        /// <summary>
        /// Links the size and position of current object to the parent
        /// </summary>
        public void LinkTo (ObjectBase parentObject, LlDomVerticalLinkType verticalLinkType, LlDomVerticalSizeAdaptionType verticalSizeAdaptionType) 
        {
            LinkTo(parentObject, verticalLinkType, verticalSizeAdaptionType, LlDomHorizontalLinkType.None, LlDomHorizontalSizeAdaptionType.None);
        }

        /// <summary>
        /// Links the size and position of current object to the parent
        /// </summary>
         public void LinkTo(ObjectBase parentObject, LlDomVerticalLinkType verticalLinkType, LlDomVerticalSizeAdaptionType verticalSizeAdaptionType,LlDomHorizontalLinkType horizontalLinkType, LlDomHorizontalSizeAdaptionType horizontalSizeAdaptionType)
        {
            // The target's UUID is written before the mode, so the mode always applies to the new
            // target.
            this.LinkUUID = parentObject.UUID;
            // The four enum values are combined with a bitwise OR. Each setting survives only if
            // its flags do not overlap with the others.
            this.LinkMode = (int)verticalLinkType | (int)verticalSizeAdaptionType | (int)horizontalLinkType | (int)horizontalSizeAdaptionType;
        }

        /// <summary>
        /// Links the size and position of current object to the parent
        /// </summary>
        public void LinkTo(ObjectBase parentObject, int linkMode)
        {
            // linkMode is passed through without validation, for callers that build the flag value
            // themselves.
            this.LinkUUID = parentObject.UUID;
            this.LinkMode = linkMode;
        }

        /// <summary>
        /// Returns an animation object
        /// </summary>
        public PropertyAnimation Animation
        {
            get
            {
                try
                {
                    // Returns null when the engine reports no Animation sub-object for this object
                    // type.
                    return new PropertyAnimation(GetObject("Animation"));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }
    }
}
