using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.Designs
{
	/// <summary>
	/// Chart-specific design; charts need only the font styles.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public interface IChartDesign : IAdhocDesign
	{
	}
}
