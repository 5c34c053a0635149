#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// The one-argument constructor appends the PDF object at the end, using objectCollection.Count
	/// as index.
	/// </summary>
	public class ObjectPdf : ObjectBase
	{
		/// <summary>
		/// Initializes a new instance of the  <see cref="ObjectPdf" /> class.
		/// </summary>
		public ObjectPdf(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectPdf" /> class.
		/// </summary>
		public ObjectPdf(CollectionObjectBases objectCollection, int index) : base("PDF", objectCollection, index)
		{
		}

		internal ObjectPdf(DomItem item) : base("PDF", item)
		{
		}
		/// <summary>
		/// See topic `List&amp;Label° Core API` &raquo; `Definition` property &raquo; `Definition` in help file for details.
		/// </summary>
		public PropertyPdfDefinition Definition
		{
			get
			{
				// Each access builds a new wrapper. Frame below behaves the same.
				return new PropertyPdfDefinition(GetObject("Definition", true));
			}
		}

		/// <summary>
		/// See topic `List&amp;Label° Core API` &raquo; `Frame` property &raquo; `Frame` in help file for details.
		/// </summary>
		public PropertyFrame Frame
		{
			get
			{
				return new PropertyFrame(GetObject("Frame", true));
			}
		}

		/// <summary>
		/// See topic `List&amp;Label° Core API` &raquo; `ExportAsPicture` property &raquo; `ExportAsPicture` in help file for details.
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
