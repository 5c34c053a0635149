using evrilix.ListLabel23.Dom;

namespace evrilix.ListLabel23.Dom
{
    ///<summary>Class for defining the collection of elements to be displayed in the foreground</summary>
    public class ForegroundShapes: DomItem
    {
        /// <summary>
        /// Created on first access and then reused for the lifetime of this wrapper.
        /// </summary>
        private CollectionForegroundShapesItems _items;
        ///<summary>Should not be called manually.</summary>
        internal ForegroundShapes(DomItem item) : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Collection of elements to be displayed</summary>
        public CollectionForegroundShapesItems Items
        {
            get
            {
                // The list is built once; changes made to the underlying object afterwards by
                // other means are not reflected.
                if (_items == null)
                {
                    _items = new CollectionForegroundShapesItems(GetObject("Items", true));
                    // InitializeList fills the collection from the underlying object and must run
                    // before the collection is returned.
                    _items.InitializeList();
                }
                return _items;
            }
        }
    }
}
