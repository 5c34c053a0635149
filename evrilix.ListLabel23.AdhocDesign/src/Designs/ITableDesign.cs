/*
 * Table-specific design contract that sets up renderer state, gives the title rectangle for a
 * state, and supplies default positions for the page date and page number.
 */
using System.ComponentModel;
using System.Drawing;
using evrilix.ListLabel23.AdhocDesign.Converter;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;

namespace evrilix.ListLabel23.AdhocDesign.Designs
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public interface ITableDesign : IAdhocDesign
	{
		Rectangle GetTitlePosition(ProjectRendererState state);

		void InitializeRenderState(ProjectRendererState state);

		PageObjectPosition GetDefaultPageDatePosition();

		PageObjectPosition GetDefaultPageNumberPosition();
	}
}
