/*
 * Z axis with no members beyond the shared content and label.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class AxisDefinitionZ : AxisDefinition
	{
	}
}
