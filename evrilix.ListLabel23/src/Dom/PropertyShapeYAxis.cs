using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for a definition of a vertical axis (Y axis)</summary>
    public class PropertyShapeYAxis: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyShapeYAxis(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Takes over the item at the given position and inserts this axis into the collection.</summary>
        /// <param name="collectionPropertyShapeAxis">The parent element's axis collection to which the element will be added</param>
        /// <param name="index">Position in the collection.</param>
        protected void Initialize(CollectionPropertyShapeAxis collectionPropertyShapeAxis, int index)
        {
            // Unlike the shape items, no new underlying item is created; the handle is taken from
            // the item already at index, so the index must be between 0 and Count - 1.
            DomItem obj = collectionPropertyShapeAxis[index] as DomItem;
            domHandle = obj.Handle;
            internalParentComponent = obj.Parent;
            // The wrapper is then inserted at the same index, so the list holds this object
            // alongside the item it was taken from.
            collectionPropertyShapeAxis.Insert(index, this);
        }

        /// <summary>Class constructor</summary>
        /// <param name="collectionPropertyShapeAxis">Collection in which to insert this <c>Y axis</c>.</param>
        public PropertyShapeYAxis(CollectionPropertyShapeAxis collectionPropertyShapeAxis) : base(collectionPropertyShapeAxis.DomItem.Parent, System.IntPtr.Zero)
        {
            // Count - 1 targets the last existing axis; with an empty collection this is -1 and
            // the indexer throws.
            Initialize(collectionPropertyShapeAxis, collectionPropertyShapeAxis.Count - 1);
        }

        /// <summary>Class constructor</summary>
        /// <param name="collectionPropertyShapeAxis">Collection in which to insert this <c>Y axis</c>.</param>
        /// <param name="index">Position in the collection.</param>
        public PropertyShapeYAxis(CollectionPropertyShapeAxis collectionPropertyShapeAxis, int index) : base(collectionPropertyShapeAxis.DomItem.Parent, System.IntPtr.Zero)
        {
            // The index must refer to an existing item.
            Initialize(collectionPropertyShapeAxis, index);
        }

        /// <summary>Coordinate labels shown on the object.</summary>
        public PropertyChartLabelCoordinateOnObject CoordinateLabelOnObject
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyChartLabelCoordinateOnObject(GetObject("CoordinateLabelOnObject", true));
            }
        }

        /// <summary>Formula for the axis value.</summary>
        public string Value
        {
            get
            {
                // Formula text, stored unchanged.
                return GetProperty("Value");
            }
            set
            {
                SetProperty("Value", value);
            }
        }
    }
}
