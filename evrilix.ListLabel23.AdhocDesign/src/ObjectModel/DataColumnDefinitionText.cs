/*
 * Text column that adds nothing and keeps the base class's formatting, which does nothing.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class DataColumnDefinitionText : DataColumnDefinition
	{
		// No additional properties
	}
}
