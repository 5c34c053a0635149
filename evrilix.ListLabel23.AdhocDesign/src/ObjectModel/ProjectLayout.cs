using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Contains general layout settings for ad-hoc projects.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class ProjectLayout
	{
		/// <summary>
		/// Defaults are portrait orientation and empty paper size and design scheme. Derived
		/// layouts may override these in their own constructors.
		/// </summary>
		public ProjectLayout()
		{
			OrientationPortrait = true;
			PaperSize = string.Empty;
			DesignScheme = string.Empty;
			// Default color scheme name. It is used whenever no other scheme is assigned.
			ColorScheme = "evrilix";
		}

		public string DesignScheme { get; set; }

		/// <summary>
		/// Name of paper size, same as used for LlPrintUsePrintDefinition.
		/// </summary>
		public string PaperSize { get; set; }

		/// <summary>
		/// True = Portrait, False = Landscape
		/// </summary>
		public bool OrientationPortrait { get; set; }

		/// <summary>
		/// Name of color scheme.
		/// </summary>
		public string ColorScheme { get; set; }
	}
}
