/*
 * Contract for rendering report parameter controls: read-only localized texts and date/time
 * patterns, one call that renders every control at once, and one that applies a selection to a
 * parent parameter and re-renders a single dependent. DefaultReportParameterRenderer implements
 * it.
 */
using System.Collections.Generic;
using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.Web.Html5Viewer;
using System.Globalization;
using System.ComponentModel;

namespace evrilix.ListLabel23.Web
{
	[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public interface IReportParameterRenderer
	{
		CultureInfo Culture { get; }
		string DatePattern { get; }
		string TimePattern { get; }
		string StringFormatError { get; }
		string StringMayNotBeEmpty { get; }
		string StringMayNotBeNull { get; }
		string StringSelectAll { get; }
		string StringSelectValues { get; }
		string EmptyValuePlaceholder { get; }

		string RefreshReportParameter(string rpId, string selection, List<ReportParameterWithData> reportParameters, Dictionary<string, System.Collections.IEnumerable> reportParameterDependencies);
		string RenderInitialReportParameterControls(List<ReportParameterWithData> reportParameters, Dictionary<string, System.Collections.IEnumerable> reportParameterDependencies);
	}
}
