using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for manually adding legend items to a map.</summary>
    public class PropertyLegendItem: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyLegendItem(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Creates the underlying item and inserts this legend item into the collection.</summary>
        protected void Initialize(CollectionManualLegend collectionManualLegend, int index)
        {
            // A new underlying legend item is created at index, and its handle is adopted before
            // insertion.
            DomItem obj = collectionManualLegend.NewItem(index, "") as DomItem;
            domHandle = obj.Handle;
            internalParentComponent = obj.Parent;
            // The wrapper is inserted at the same index to keep the list aligned with the
            // underlying items.
            collectionManualLegend.Insert(index, this);
        }

        /// <summary>Should not be called manually.</summary>
        public PropertyLegendItem(CollectionManualLegend collectionManualLegend) : base(collectionManualLegend.DomItem.Parent, System.IntPtr.Zero)
        {
            // Appends at Count.
            Initialize(collectionManualLegend, collectionManualLegend.Count);
        }

        /// <summary>Class constructor</summary>
        /// <remarks>The item is inserted into the collection at the given index.</remarks>
        public PropertyLegendItem(CollectionManualLegend collectionManualLegend, int index) : base(collectionManualLegend.DomItem.Parent, System.IntPtr.Zero)
        {
            // The index must lie between 0 and Count inclusive.
            Initialize(collectionManualLegend, index);
        }

        /// <summary>Legend entry color.</summary>
        public String Color
        {
            get
            {
                // Color text, passed through unchanged.
                return GetProperty("Color");
            }
            set
            {
                SetProperty("Color", value);
            }
        }

        /// <summary>Filter formula to get shapes referring to this legend entry.</summary>
        /// <remarks>Can be e.g.: <c>%Sales% &gt; 100000.0 AND %Taxes% &lt;= 20.0</c></remarks>
        public String Formula
        {
            get
            {
                // Filter formula deciding which shapes this entry covers; it is stored unchanged.
                return GetProperty("Formula");
            }
            set
            {
                SetProperty("Formula", value);
            }
        }

        /// <summary>Legend entry text.</summary>
        public String Text
        {
            get
            {
                // Text shown for the legend entry.
                return GetProperty("Text");
            }
            set
            {
                SetProperty("Text", value);
            }
        }
    }
}
