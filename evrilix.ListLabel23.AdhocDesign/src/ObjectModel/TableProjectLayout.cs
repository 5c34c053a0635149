using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Layout for table reports. It adds zebra rows and positions and formats for the page date and
	/// page number.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class TableProjectLayout : ProjectLayout
	{

		/// <summary>
		/// Whether to use alternate row colors or not.
		/// </summary>
		public bool UseZebraPattern { get; set; }

		/// <summary>
		/// Configuration for page date variable.
		/// </summary>
		public PageObjectPosition PageDatePosition { get; set; }

		/// <summary>
		/// Configuration for page number variable.
		/// </summary>
		public PageObjectPosition PageNumberPosition { get; set; }

		/// <summary>
		/// Determines if page number should only be page number or cover-style string like "1/5".
		/// </summary>
		public PageNumberFormatTypes PageNumberFormat { get; set; }

	}
}
