using evrilix.ListLabel23.Dom;

namespace evrilix.ListLabel23.Dom
{
    ///<summary>Class for defining the collection of elements to be displayed in the background</summary>
    public class BackgroundShapes: DomItem
    {
        /// <summary>
        /// Created on first access and then reused for the lifetime of this wrapper.
        /// </summary>
        private CollectionBackgroundShapesItems _items;
        ///<summary>Should not be called manually.</summary>
        internal BackgroundShapes(DomItem item) : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Collection of elements to be displayed</summary>
        public CollectionBackgroundShapesItems Items
        {
            get
            {
                // The list is built once; later changes made outside this wrapper are not picked
                // up.
                if (_items == null)
                {
                    _items = new CollectionBackgroundShapesItems(GetObject("Items", true));
                    // The collection must be filled with InitializeList before it is handed out.
                    _items.InitializeList();
                }
                return _items;
            }
        }
    }
}
