/*
 * Names renderable items; the document title is the only member.
 */
namespace evrilix.ListLabel23.AdhocDesign.Converter
{
	internal enum RenderItems
	{
		DocumentTitle = 0
	}
}
