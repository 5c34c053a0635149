#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// The one-argument constructor appends the template at the end, using objectCollection.Count
	/// as index.
	/// </summary>
	public class ObjectTemplate : ObjectBase
	{
		/// <summary>
		/// Initializes a new instance of the  <see cref="ObjectTemplate" /> class.
		/// </summary>
		public ObjectTemplate(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectTemplate" /> class.
		/// </summary>
		public ObjectTemplate(CollectionObjectBases objectCollection, int index) : base("Template", objectCollection, index)
		{
		}

		internal ObjectTemplate(DomItem item) : base("Template", item)
		{
		}

		/// <summary>
		/// See topic `List&amp;Label® Core API` &raquo; `ColorFade` property &raquo; `ColorFade` in help file for details.
		/// </summary>
		public string ColorFade
		{
			get
			{
				return GetProperty("ColorFade");
			}
			set
			{
				SetProperty("ColorFade", value);
			}
		}

		/// <summary>
		/// See topic `List&amp;Label® Core API` &raquo; `Isotropic` property &raquo; `Isotropic` in help file for details.
		/// </summary>
		public string Isotropic
		{
			get
			{
				return GetProperty("Isotropic");
			}
			set
			{
				SetProperty("Isotropic", value);
			}
		}

		/// <summary>
		/// See topic `List&amp;Label® Core API` &raquo; `FileInfo` property &raquo; `FileInfo` in help file for details.
		/// </summary>
		public PropertyDrawingFileInfo FileInfo
		{
			get
			{
				// Each access builds a new wrapper over the FileInfo sub-object.
				return new PropertyDrawingFileInfo(GetObject("FileInfo", true));
			}
		}

		/// <summary>
		/// See topic `List&amp;Label® Core API` &raquo; `ShowOnPreview` property &raquo; `ShowOnPreview` in help file for details.
		/// </summary>
		public string ShowOnPreview
		{
			get
			{
				return GetProperty("ShowOnPreview");
			}
			set
			{
				SetProperty("ShowOnPreview", value);
			}
		}
	}
}
