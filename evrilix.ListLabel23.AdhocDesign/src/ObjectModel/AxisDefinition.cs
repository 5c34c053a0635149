/*
 * Base for chart axes that holds a content expression and a label; only the content is reported as
 * a used identifier, never the label.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public abstract class AxisDefinition : IContainsUsedIdentifiers
	{
		public string Content { get; set; }

		public string Label { get; set; }

		public void ExtractUsedIdentifiers(IUsedIdentifierList result)
		{
			result.DefineUsedIdentifier(this.Content);
		}
	}
}
