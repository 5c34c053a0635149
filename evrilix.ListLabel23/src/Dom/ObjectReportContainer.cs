#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// The one-argument constructor appends the container after the last object, using
    /// objectCollection.Count as index.
    /// </summary>
    public class ObjectReportContainer : ObjectBase
    {
        /// <summary>
        /// Initializes a new instance of the  <see cref="ObjectReportContainer" /> class.
        /// </summary>
        public ObjectReportContainer(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ObjectReportContainer" /> class.
        /// </summary>
        public ObjectReportContainer(CollectionObjectBases objectCollection, int index) : base("ReportContainer", objectCollection, index)
        {
        }

        internal ObjectReportContainer(DomItem item) : base("ReportContainer", item)
        {
        }

        #region Filling

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `DefaultFont` property &raquo; `DefaultFont` in help file for details.
        /// </summary>
        public PropertyFontExt DefaultFont
        {
            get
            {
                // DefaultFont, Filling and Frame build a new wrapper on every access. Only
                // SubItems is cached.
                return new PropertyFontExt(GetObject("DefaultFont", true));
            }
        }

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `Filling` property &raquo; `Filling` in help file for details.
        /// </summary>
        public PropertyFillingExt Filling
        {
            get
            {
                return new PropertyFillingExt(GetObject("Filling", true));
            }
        }

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `Frame` property &raquo; `Frame` in help file for details.
        /// </summary>
        public PropertyFrame Frame
        {
            get
            {
                return new PropertyFrame(GetObject("Frame", true));
            }
        }

        /// <summary>
        /// Nothing in this class clears this cache, so SubItems returns the same collection for the
        /// lifetime of this wrapper.
        /// </summary>
        private CollectionSubItemBases subItemCollection;

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `SubItems` property &raquo; `SubItems` in help file for details.
        /// </summary>
        public CollectionSubItemBases SubItems
        {
            get
            {
                if (subItemCollection == null)
                {
                    subItemCollection = new CollectionSubItemBases(GetObject("SubItems", true));
                    // The list is initialised before the collection is first handed out.
                    // ProjectBase.CurrentObject walks it to match sub-item handles.
                    subItemCollection.InitializeList();
                }
                return subItemCollection;
            }
        }

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `DefaultColumns` property &raquo; `DefaultColumns` in help file for details.
        /// </summary>
        public PropertyDefaultColumns DefaultColumns
        {
            get
            {
                return new PropertyDefaultColumns(GetObject("DefaultColumns", true));
            }
        }

        #endregion

    }
}
