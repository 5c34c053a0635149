using evrilix.ListLabel23.Dom;

namespace evrilix.ListLabel23.Dom
{
    ///<summary>Class for an element in the collection of foreground elements</summary>
    public class PropertyForegroundShapesItem: PropertyShapeItemBase
    {
        ///<summary>Should not be called manually.</summary>
        internal PropertyForegroundShapesItem(DomItem item) : base(item)
        {
        }

        /// <summary>Creates the underlying item and inserts this element into the collection.</summary>
        /// <param name="collectionForegroundShapesItems">The parent element's collection of foreground shapes to which the element will be added</param>
        /// <param name="index">The element will be inserted to the collection at this index</param>
        protected void Initialize(CollectionForegroundShapesItems collectionForegroundShapesItems, int index)
        {
            // NewItem creates the underlying item at index first; this wrapper takes its handle so
            // that both refer to one element.
            DomItem obj = collectionForegroundShapesItems.NewItem(index, "") as DomItem;
            // The handle must be set before the Insert below, because this object was built with
            // IntPtr.Zero.
            domHandle = obj.Handle;
            internalParentComponent = obj.Parent;
            // Adds the wrapper to the managed list at the same index as the new underlying item,
            // which keeps the two aligned.
            collectionForegroundShapesItems.Insert(index, this);
        }
        ///<summary>Should not be called manually.</summary>
        public PropertyForegroundShapesItem(CollectionForegroundShapesItems collectionForegroundShapesItems) : base(collectionForegroundShapesItems.DomItem.Parent, System.IntPtr.Zero)
        {
            // Appends: the index equals the current Count.
            Initialize(collectionForegroundShapesItems, collectionForegroundShapesItems.Count);
        }

        /// <summary>Class constructor</summary>
        /// <param name="collectionForegroundShapesItems">The parent element's collection of foreground shapes to which the element will be added</param>
        /// <param name="index">The element will be inserted to the collection at this index</param>
        public PropertyForegroundShapesItem(CollectionForegroundShapesItems collectionForegroundShapesItems, int index) : base(collectionForegroundShapesItems.DomItem.Parent, System.IntPtr.Zero)
        {
            // The index must be valid for both NewItem and Insert, so 0 to Count inclusive.
            Initialize(collectionForegroundShapesItems, index);
        }

        /// <summary>Controls whether the element is restricted to the data region</summary>
        public bool RestrictToDataRegion
        {
            get
            {
                // Only the exact text "True" reads as true.
                return GetProperty("RestrictToDataRegion") == "True";
            }
            set
            {
                // Writes "True" or "False" to match the getter's comparison.
                SetProperty("RestrictToDataRegion", value ? "True" : "False");
            }
        }
    }
}
