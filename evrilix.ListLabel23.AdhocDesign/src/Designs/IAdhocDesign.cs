/*
 * Contract for a design that has an internal name and applies a font to each style type.
 */
using System.ComponentModel;
using evrilix.ListLabel23.Dom;

namespace evrilix.ListLabel23.AdhocDesign.Designs
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public interface IAdhocDesign
	{
		string InternalName { get; }

		void ApplyFontStyle(StyleTypes type, PropertyFont font);
	}
}
