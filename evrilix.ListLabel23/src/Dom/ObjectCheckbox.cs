#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Stored under the "LLX:LLCheckbox" tag. The one-argument constructor appends it using
    /// objectCollection.Count as index.
    /// </summary>
    public class ObjectCheckbox : ObjectBase
    {
		/// <summary>
		/// Initializes a new instance of the  <see cref="ObjectCheckbox" /> class.
		/// </summary>
		public ObjectCheckbox(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectCheckbox" /> class.
		/// </summary>
		public ObjectCheckbox(CollectionObjectBases objectCollection, int index) : base("LLX:LLCheckbox", objectCollection, index)
		{
		}

		internal ObjectCheckbox(DomItem item) : base("LLX:LLCheckbox", item)
		{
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
        /// Returns a PropertyCheckboxDefinition object, which provides access to the checkbox via DOM
        /// </summary>
        public PropertyCheckboxDefinition Definition
        {
            get
            {
                // Each access builds a new wrapper over the Definition sub-object, which holds the
                // checkbox-specific settings.
                return new PropertyCheckboxDefinition(GetObject("Definition", true));
            }
        }

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `ExportAsPicture` property &raquo; `ExportAsPicture` in help file for details.
        /// </summary>
        public string ExportAsPicture
        {
            get
            {
                return GetProperty("ExportAsPicture");
            }
            set
            {
                SetProperty("ExportAsPicture", value);
            }
        }
    }
}
