#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// The one-argument constructor appends the crosstab at the end, using objectCollection.Count
	/// as index.
	/// </summary>
	public class ObjectCrosstab : ObjectBase
	{
		/// <summary>
		/// Initializes a new instance of the  <see cref="ObjectCrosstab" /> class.
		/// </summary>
		public ObjectCrosstab(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectCrosstab" /> class.
		/// </summary>
		public ObjectCrosstab(CollectionObjectBases objectCollection, int index) : base("LLX:LLCrosstab", objectCollection, index)
		{
		}

		internal ObjectCrosstab(DomItem item) : base("LLX:LLCrosstab", item)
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
		/// See topic `List&amp;Label® Core API` &raquo; `Definition` property &raquo; `Definition` in help file for details.
		/// </summary>
		public PropertyCrosstabDefinition Definition
		{
			get
			{
				// Each access builds a new wrapper, so keeping one reference avoids repeated
				// lookups.
				return new PropertyCrosstabDefinition(GetObject("Definition", true));
			}
		}

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `SourceTablePath` property &raquo; `SourceTablePath` in help file for details.
        /// </summary>
		public string SourceTablePath
		{
			get
			{
				return GetProperty("SourceTablePath");
			}
			set
			{
				SetProperty("SourceTablePath", value);
			}
		}
	}
}
