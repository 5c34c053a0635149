#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// Wraps the object stored under the "LLX:LlHTMLObject" tag. The one-argument constructor
	/// appends it at the end by passing objectCollection.Count as index, so objectCollection must
	/// not be null there.
	/// </summary>
	public class ObjectHtml : ObjectBase
	{
		/// <summary>
		///Initializes a new instance of the  <see cref="ObjectHtml" /> class.
		/// </summary>
		public ObjectHtml(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectHtml" /> class.
		/// </summary>
		public ObjectHtml(CollectionObjectBases objectCollection, int index) : base("LLX:LlHTMLObject", objectCollection, index)
		{
		}

		/// <summary>
		/// Wraps an item that already exists in the project. Nothing is written, only the type tag
		/// is passed on.
		/// </summary>
		internal ObjectHtml(DomItem item) : base("LLX:LlHTMLObject", item)
		{
		}

		/// <summary>
		/// See topic `List&amp;Label® Core API` &raquo; `AllowPageBreak` property &raquo; `AllowPageBreak` in help file for details.
		/// </summary>
		public string AllowPageBreak
		{
			get
			{
				return GetProperty("AllowPageBreak");
			}
			set
			{
				SetProperty("AllowPageBreak", value);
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

		/// <summary>
		/// See topic `List&amp;Label® Core API` &raquo; `Frame` property &raquo; `Frame` in help file for details.
		/// </summary>
		public PropertyFrame Frame
		{
			get
			{
				// Each access builds a new wrapper, so two reads never return the same instance.
				return new PropertyFrame(GetObject("Frame", true));
			}
		}

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `Contents` property &raquo; `Contents` in help file for details.
        /// </summary>
	    public string Contents
	    {
	        get
	        {
	            return GetProperty("Contents");
	        }
	        set
	        {
	            SetProperty("Contents", value);
	        }
	    }

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `Contents` property &raquo; `Content types` in help file for details.
        /// </summary>
	    public string ContentType
	    {
	        get
	        {
	            return GetProperty("ContentType");
	        }
	        set
	        {
	            SetProperty("ContentType", value);
	        }
	    }
        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `FitToObject` property &raquo; `FitToObject` in help file for details.
        /// </summary>
	    public string FitToObject
		{
			get
			{
				return GetProperty("FitToObject");
			}
			set
			{
				SetProperty("FitToObject", value);
			}
		}
	}
}
