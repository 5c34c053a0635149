using evrilix.ListLabel23.Dom;

namespace evrilix.ListLabel23.Dom
{
    ///<summary>Class for an element in the collection of background elements</summary>
    public class PropertyBackgroundShapesItem: PropertyShapeItemBase
    {
        ///<summary>Should not be called manually.</summary>
        public PropertyBackgroundShapesItem(DomItem item) : base(item)
        {
        }

        /// <summary>Creates the underlying item and inserts this element into the collection.</summary>
        /// <param name="collectionBackgroundShapesItems">The parent element's collection of background shapes to which the element will be added</param>
        /// <param name="index">The element will be inserted to the collection at this index</param>
        protected void Initialize(CollectionBackgroundShapesItems collectionBackgroundShapesItems, int index)
        {
            // The underlying item is created first, and this wrapper adopts its handle and parent.
            DomItem obj = collectionBackgroundShapesItems.NewItem(index, "") as DomItem;
            domHandle = obj.Handle;
            internalParentComponent = obj.Parent;
            // The wrapper is inserted at the same index to keep the list aligned with the
            // underlying items.
            collectionBackgroundShapesItems.Insert(index, this);
        }

        ///<summary>Should not be called manually.</summary>
        public PropertyBackgroundShapesItem(CollectionBackgroundShapesItems collectionBackgroundShapesItems) : base(collectionBackgroundShapesItems.DomItem.Parent, System.IntPtr.Zero)
        {
            // Appends at Count.
            Initialize(collectionBackgroundShapesItems, collectionBackgroundShapesItems.Count);
        }

        /// <summary>Class constructor</summary>
        /// <param name="collectionBackgroundShapesItems">The parent element's collection of background shapes to which the element will be added</param>
        /// <param name="index">The element will be inserted to the collection at this index</param>
        public PropertyBackgroundShapesItem(CollectionBackgroundShapesItems collectionBackgroundShapesItems, int index) : base(collectionBackgroundShapesItems.DomItem.Parent, System.IntPtr.Zero)
        {
            // The index must lie between 0 and Count inclusive.
            Initialize(collectionBackgroundShapesItems, index);
        }

        /// <summary>Defines the offset used to position the shape</summary>
        public string Offset
        {
            get
            {
                // The offset is kept as a raw string.
                return GetProperty("Offset");
            }
            set
            {
                SetProperty("Offset", value);
            }
        }
    }
}
