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

        /// <summary>Creates a new axis item at the given position and inserts this axis into the collection.</summary>
        /// <param name="collectionPropertyShapeAxis">The parent element's axis collection to which the element will be added</param>
        /// <param name="index">Position in the collection.</param>
        protected void Initialize(CollectionPropertyShapeAxis collectionPropertyShapeAxis, int index)
        {
            DomItem obj = collectionPropertyShapeAxis.NewItem(index, string.Empty);
            domHandle = obj.Handle;
            internalParentComponent = obj.Parent;
            // The wrapper is inserted at the same index, so the list and the underlying items
            // stay in the same order.
            collectionPropertyShapeAxis.Insert(index, this);
        }

        /// <summary>Class constructor</summary>
        /// <param name="collectionPropertyShapeAxis">Collection in which to insert this <c>Y axis</c>.</param>
        public PropertyShapeYAxis(CollectionPropertyShapeAxis collectionPropertyShapeAxis) : base(collectionPropertyShapeAxis.DomItem.Parent, System.IntPtr.Zero)
        {
            // The new axis is appended after the existing ones.
            Initialize(collectionPropertyShapeAxis, collectionPropertyShapeAxis.Count);
        }

        /// <summary>Class constructor</summary>
        /// <param name="collectionPropertyShapeAxis">Collection in which to insert this <c>Y axis</c>.</param>
        /// <param name="index">Position in the collection.</param>
        public PropertyShapeYAxis(CollectionPropertyShapeAxis collectionPropertyShapeAxis, int index) : base(collectionPropertyShapeAxis.DomItem.Parent, System.IntPtr.Zero)
        {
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
