/*
 * Declares the jobs run for ad-hoc projects: rendering a preview image from a project file,
 * converting an ad-hoc project into an output file, listing color schemes and cancelling the job
 * in progress.
 */
using System;
using System.ComponentModel;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;

namespace evrilix.ListLabel23.AdhocDesign.Converter
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public interface IAdhocDesignJobProcessor
	{
		void CreatePreviewImage(string llProjectFile, LlProject llProjectType, string outputFile, CreatePreviewImageOptions options);

		AdhocConverterResult ConvertAdhocProject(AdhocProject project, string outputFile, ProjectConverterContext context);

		Tuple<string[], string[], string[]> GetColorSchemes();

		void CancelCurrentJob();
	}
}
