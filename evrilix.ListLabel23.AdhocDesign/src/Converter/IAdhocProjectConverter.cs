/*
 * Internal contract that converts an ad-hoc project, through a ListLabel instance, into an output
 * file.
 */
using evrilix.ListLabel23.AdhocDesign.ObjectModel;

namespace evrilix.ListLabel23.AdhocDesign.Converter
{
	internal interface IAdhocProjectConverter
	{
		AdhocConverterResult ConvertToLlProject(AdhocProject project, ListLabel ll, string outputFile);
	}
}
