#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// The one-argument constructor appends the object at the end, using objectCollection.Count as
	/// index.
	/// </summary>
	public class ObjectDataGraphic : ObjectBase
	{
		/// <summary>
		/// Initializes a new instance of the  <see cref="ObjectDataGraphic" /> class.
		/// </summary>
		public ObjectDataGraphic(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectDataGraphic" /> class.
		/// </summary>
		public ObjectDataGraphic(CollectionObjectBases objectCollection, int index) : base("DataGraphic", objectCollection, index)
		{
		}

		internal ObjectDataGraphic(DomItem item) : base("DataGraphic", item)
		{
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

		/// <summary>
		/// See topic `List&amp;Label® Core API` &raquo; `Definition` property &raquo; `Definition` in help file for details.
		/// </summary>
		public PropertyDataGraphicDefinition Definition
		{
			get
			{
				// Each access builds a new wrapper over the Definition sub-object.
				return new PropertyDataGraphicDefinition(GetObject("Definition", true));
			}
		}
	}
}
