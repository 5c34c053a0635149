using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Layout for chart reports. It differs from the base only in defaulting to landscape.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class ChartProjectLayout : ProjectLayout
	{

		public ChartProjectLayout()
		{
			// Runs after the base constructor, so it overrides the portrait default.
			OrientationPortrait = false;
		}

		/// <summary>
		/// True = Chart Labels are Values, False = Chart Labels are Labels (e.g. fieldname).
		/// </summary>
		public bool LabelsOnDataPoints { get; set; }
	}
}
