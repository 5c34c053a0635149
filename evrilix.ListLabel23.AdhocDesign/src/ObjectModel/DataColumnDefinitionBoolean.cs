/*
 * Boolean column that keeps the base class's output formatting, which changes nothing.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class DataColumnDefinitionBoolean : DataColumnDefinition
	{
		// No properties for Booleans
	}
}
