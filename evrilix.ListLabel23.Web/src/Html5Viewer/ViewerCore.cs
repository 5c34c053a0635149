using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Web;
using evrilix.ListLabel23.Dom;
using evrilix.ListLabel23.Web.Html5Viewer;
using Newtonsoft.Json;

namespace evrilix.ListLabel23.Web
{
	/// <summary>
	/// Options of the HTML5 viewer control.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Html5ViewerOptions
	{
		/// <summary>Theme letter of the error boxes and controls (a, b, c).</summary>
		public string DataTheme { get; set; } = "a";
		/// <summary>Renders the report parameter controls close together.</summary>
		public bool UseUIMiniStyle { get; set; }
		/// <summary>Data handed to OnListLabelRequest with each request of the viewer.</summary>
		public object CustomData { get; set; }
		/// <summary>Height of the rendered pages in pixels.</summary>
		public int PageHeight { get; set; } = 1169;

		private ILlLogger _logger;
		[Browsable(false)]
		public ILlLogger Logger { get => _logger ?? Html5ViewerConfig.Logger; set => _logger = value; }
	}

	/// <summary>
	/// Writes the viewer into a page: creates the viewer instance and emits the markup, the style and the script that
	/// load its pages from the Html5Viewer controller.
	/// </summary>
	public class Html5ViewerRenderer
	{
		private readonly string _reportName;
		private readonly Html5ViewerOptions _options;

		public Html5ViewerRenderer(string reportName, Html5ViewerOptions options)
		{
			_reportName = reportName;
			_options = options ?? new Html5ViewerOptions();
		}

		private static string Resource(string name)
		{
			using (var reader = new StreamReader(typeof(Html5ViewerRenderer).Assembly.GetManifestResourceStream("evrilix.ListLabel23.Web.Html5Viewer." + name)))
				return reader.ReadToEnd();
		}

		public string Render(HttpContextBase context)
		{
			Html5ViewerConfig.EnsureIsConfigured();
			string id = Html5ViewerController.CreateInstance(_reportName, _options);
			string api = context.Request.ApplicationPath.TrimEnd('/') + "/" + Html5ViewerConfig.RoutePrefix + "/Html5Viewer/";
			var formats = Html5ViewerController.GetSupportedExportFormats(id).Select(f => "<option>" + f + "</option>");
			return "<style>" + Resource("viewer.css") + "</style>"
				+ "<div class=\"ll-viewer\" id=\"ll-viewer-" + id + "\" data-instance=\"" + id + "\" data-api=\"" + api + "\">"
				+ "<div class=\"ll-toolbar\"><button data-go=\"first\">|&lt;</button><button data-go=\"prev\">&lt;</button>"
				+ "<span class=\"ll-info\"></span><button data-go=\"next\">&gt;</button><button data-go=\"last\">&gt;|</button>"
				+ "<select class=\"ll-format\">" + string.Concat(formats) + "</select><button data-go=\"export\">&#8681;</button>"
				+ "<button data-go=\"params\">?</button></div><div class=\"ll-params\"></div><div class=\"ll-page\"></div></div>"
				+ "<script>" + Resource("viewer.js") + "</script>";
		}
	}

	/// <summary>
	/// The states of one viewer instance: the report and, on top, one state per drill-down level.
	/// </summary>
	internal class ViewerStack<T> : Stack<T>
	{
		public int DrillDownLevel { get; set; }
	}

	/// <summary>
	/// One printed report of a viewer instance: prints it through OnListLabelRequest into a preview file, keeps its
	/// pages as PNG with one HTML file each, the page history, the report parameters and the exports.
	/// </summary>
	internal sealed class ViewerPrintState : IDisposable
	{
		public enum HistoryItemType { Page, DrillDown }

		public sealed class HistoryItem
		{
			public string Data { get; set; }
			public HistoryItemType Type { get; set; }
			public int PageNumber { get; set; }
		}

		private static readonly Dictionary<string, LlExportTarget> Targets = new Dictionary<string, LlExportTarget>(StringComparer.OrdinalIgnoreCase)
			{ ["PDF"] = LlExportTarget.Pdf, ["HTML"] = LlExportTarget.Html, ["TXT"] = LlExportTarget.Text, ["XML"] = LlExportTarget.Xml, ["XLS"] = LlExportTarget.Xls };

		private readonly Stack<HistoryItem> _history = new Stack<HistoryItem>();
		private readonly Dictionary<string, string> _exports = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
		private readonly string _stateId;
		private IntPtr _resources;
		private string _drillDownData;

		public ViewerPrintState(string reportName, string instanceId, object customData, Html5ViewerOptions viewerOptions)
		{
			ReportName = reportName;
			InstanceId = _stateId = instanceId;
			CustomData = customData ?? viewerOptions.CustomData;
			ViewerOptions = viewerOptions;
			ReportParameters = ProjectReportParameters();
			ReportParameterRenderer = new DefaultReportParameterRenderer(viewerOptions, "en-US", "yyyy-MM-dd", "(all)", "(select)", "may not be empty", "may not be null", "format error", "(empty)");
		}

		public ViewerPrintState(ViewerPrintState parent, string instanceId, string drillDownInstanceId)
			: this(parent.ReportName, instanceId, parent.CustomData, parent.ViewerOptions)
		{
			_stateId = drillDownInstanceId;
			IsDrillDownInstance = true;
			ReportParameters = parent.ReportParameters;
		}

		public string ReportName { get; }
		public string InstanceId { get; }
		public object CustomData { get; }
		public Html5ViewerOptions ViewerOptions { get; }
		public bool IsDrillDownInstance { get; }
		public object PrintLocker { get; } = new object();
		public bool PrintAborted { get; private set; }
		public bool GlobalAborted { get; private set; }
		public bool ExportFinished { get; private set; }
		public int PageCount { get; private set; }
		public string ExportPath { get; private set; }
		public string ErrorMessage { get; private set; }
		public string ErrorMessageClient { get; private set; }
		public string ReportParamsSaved { get; set; }
		public List<ReportParameterWithData> ReportParameters { get; private set; }
		public Dictionary<string, IEnumerable> ReportParameterDependencies { get; } = null;
		public IReportParameterRenderer ReportParameterRenderer { get; }
		public ReadOnlyCollection<string> SupportedExportFormats { get; } = new ReadOnlyCollection<string>(Targets.Keys.ToList());
		public KeyValuePair<string, string> LlLanguagei18n => new KeyValuePair<string, string>("en", "en-US");

		public void HistoryPush(string data, HistoryItemType type, int pageNumber) => _history.Push(new HistoryItem { Data = data, Type = type, PageNumber = pageNumber });

		/// <summary>The page shown last (where a drill-down started), or null when there is none.</summary>
		public HistoryItem HistoryPop() => _history.Count > 0 ? _history.Pop() : null;

		public void Abort() { if (!ExportFinished) PrintAborted = true; }

		/// <summary>Prints the report unless it was printed already; false when it was aborted.</summary>
		public bool StartExportAndWaitForPage(int pageNum)
		{
			lock (PrintLocker)
			{
				if (!ExportFinished && ErrorMessage == null && !GlobalAborted) Print();
			}
			return !PrintAborted && !GlobalAborted;
		}

		/// <summary>Prints the report anew (drill-down data and flags as given); false when it was aborted.</summary>
		public bool TriggerPrint(string data, bool isDrillDown, int pageNum, int flags)
		{
			if (isDrillDown) _drillDownData = data;
			PrintAborted = false;
			Print();
			return !PrintAborted && !GlobalAborted;
		}

		/// <summary>The report parameters the project defines (none when there is none): identifier as name, prompt as label.</summary>
		private List<ReportParameterWithData> ProjectReportParameters()
		{
			var parameters = new List<ReportParameterWithData>();
			var args = new ListLabelRequestEventArgs(ReportName, InstanceId, CustomData, ViewerOptions.Logger, true);
			Html5ViewerController.GetNewListLabel(args, null, InstanceId);
			using (var ll = args.NewInstance)
			using (var project = new ProjectList(ll))
			{
				try
				{
					project.Open(ReportName, LlDomFileMode.OpenOrCreate, LlDomAccessMode.ReadOnly);
				}
				catch (LL_CfgBadFile_Exception)
				{
					// A layout in the engine's plain format (no project objects) defines no parameters.
					return parameters;
				}
				foreach (ReportParameter p in project.ReportParameters)
					parameters.Add(new ReportParameterWithData
					{
						Name = p.Identifier, Guid = p.Identifier,
						Label = string.IsNullOrEmpty(p.Prompt) ? null : Convert.ToString(ll.EvaluateExpression(p.Prompt, false)),
						MultipleChoice = bool.TryParse(p.AllowMultipleValues, out bool multiple) && multiple,
						MayBeNull = bool.TryParse(p.AllowNull, out bool mayBeNull) && mayBeNull
					});
			}
			return parameters;
		}

		private ListLabel NewListLabel(bool init)
		{
			var args = new ListLabelRequestEventArgs(ReportName, InstanceId, CustomData, ViewerOptions.Logger, init);
			Html5ViewerController.GetNewListLabel(args, null, InstanceId);
			ExportPath = Path.Combine(args.ExportPath, _stateId);
			Directory.CreateDirectory(ExportPath);
			_resources = args.NewInstance.Core.LlGetOption(LlConfigurationOption.ListLabelResourcesDLL);
			foreach (var p in ReportParameters)
				args.NewInstance.Variables.Add(p.Name, string.Join(";", p.Selection));
			if (_drillDownData != null) args.NewInstance.Variables.Add("DrillDown.Data", _drillDownData);
			return args.NewInstance;
		}

		private void Print()
		{
			ErrorMessage = ErrorMessageClient = null;
			ExportFinished = false;
			PageCount = 0;
			try
			{
				string preview;
				using (var ll = NewListLabel(ExportPath == null))
				{
					preview = Path.Combine(ExportPath, "report.ll");
					ll.Export(new ExportConfiguration(LlExportTarget.Preview, preview, ReportName));
				}
				string picture = HttpRuntime.AppDomainAppVirtualPath?.TrimEnd('/') + "/" + Html5ViewerConfig.RoutePrefix + "/Html5Viewer/Picture?instanceId=" + InstanceId + "&picName=";
				using (var file = new PreviewFile(preview, false))
				{
					for (int i = 0; i < file.Count && !PrintAborted && !GlobalAborted; i++)
					{
						string name = string.Format("page{0}.png", i + 1);
						using (var bitmap = file[i].GetBitmap(ViewerOptions.PageHeight))
							bitmap.Save(Path.Combine(ExportPath, name), ImageFormat.Png);
						File.WriteAllText(GetPagePath(i + 1), "<img class=\"ll-page-img\" id=\"page_" + (i + 1) + "\" src=\"" + picture + name + "\" />");
						PageCount = i + 1;
					}
				}
				ExportFinished = !PrintAborted;
			}
			catch (Exception ex)
			{
				ViewerOptions.Logger.Error(LogCategory.Controller, "Html5Viewer({0}): print failed: {1}", InstanceId, ex);
				ErrorMessage = ex.Message;
			}
		}

		public string GetPagePath(int pageNum) => Path.Combine(ExportPath, "page" + pageNum + ".html");

		public int GetPageNumberById(string pageId) => int.TryParse(pageId?.Replace("page_", ""), out int n) && n <= PageCount ? n : -1;

		/// <summary>Exports the report to the target (PDF, TXT, HTML, XML, XLS) into the instance's export folder.</summary>
		public void TriggerExport(string target, string data)
		{
			if (!Targets.TryGetValue(target ?? string.Empty, out var exportTarget))
				throw new ListLabelException("Unsupported export format: " + target);
			lock (PrintLocker)
			{
				using (var ll = NewListLabel(false))
				{
					string path = Path.Combine(ExportPath, "export." + ExportEnumHelper.GetExtensionFromExportTarget(exportTarget));
					ll.Export(new ExportConfiguration(exportTarget, path, ReportName));
					_exports[target] = path;
				}
			}
		}

		public string GetFullReportPath(string target) =>
			_exports.TryGetValue(target ?? string.Empty, out var path) ? path : throw new FileNotFoundException("No export for " + target + " was made.");

		/// <summary>
		/// Takes the report parameters posted by the viewer: a JSON object of parameter names and their value or list
		/// of values. Returns the errors found; the parameters are only taken without errors.
		/// </summary>
		public List<ReportParametersHelper.ReportParameterError> SetReportParameters(string reportParams)
		{
			var errors = new List<ReportParametersHelper.ReportParameterError>();
			if (string.IsNullOrWhiteSpace(reportParams)) return errors;
			Dictionary<string, object> values;
			try
			{
				values = JsonConvert.DeserializeObject<Dictionary<string, object>>(reportParams);
			}
			catch (JsonException ex)
			{
				errors.Add(new ReportParametersHelper.ReportParameterError(string.Empty, ex.Message));
				return errors;
			}
			var parameters = new List<ReportParameterWithData>();
			foreach (var v in values)
			{
				var old = ReportParameters.FirstOrDefault(p => p.Name == v.Key) ?? new ReportParameterWithData { Name = v.Key, Guid = v.Key };
				old.Selection = v.Value is Newtonsoft.Json.Linq.JArray list ? list.Select(x => x.ToString()).ToList() : new List<string> { Convert.ToString(v.Value, System.Globalization.CultureInfo.InvariantCulture) };
				if (!old.MayBeNull && old.Selection.All(string.IsNullOrEmpty))
					errors.Add(new ReportParametersHelper.ReportParameterError(v.Key, ReportParameterRenderer.StringMayNotBeEmpty));
				parameters.Add(old);
			}
			if (errors.Count == 0) ReportParameters = parameters;
			return errors;
		}

		public string GetTranslatedString(uint id)
		{
			var text = new StringBuilder(1024);
			return NativeMethods.LoadString(_resources, id, text, text.Capacity + 1) != 0 ? text.ToString() : "[unknown string id]";
		}

		public void Dispose()
		{
			GlobalAborted = true;
			lock (PrintLocker)
			{
				if (ExportPath != null && Directory.Exists(ExportPath)) Directory.Delete(ExportPath, true);
			}
		}
	}
}

namespace evrilix.ListLabel23.Web.Html5Viewer
{
	public enum ReportParameterControlType { String, Integer, Float, Date, DateTime }
	public enum ReportParameterSourceMode { FreeInput, Choices, ChoicesInternalOnly }
	public enum ReportParameterSourceType { Text, Numeric, Date, Boolean }

	/// <summary>
	/// A report parameter as the viewer shows it: its choices, the current selection and its parent parameter.
	/// </summary>
	public class ReportParameterWithData
	{
		public string Guid { get; set; }
		public string ParentGuid { get; set; }
		public string Name { get; set; }
		public string Label { get; set; }
		public bool VisibleInControlGroup { get; set; } = true;
		public bool MultipleChoice { get; set; }
		public bool MayBeNull { get; set; }
		public string NullKey { get; set; } = "{null}";
		public string NullUiValue { get; set; } = string.Empty;
		public ReportParameterControlType ControlType { get; set; }
		public ReportParameterSourceMode SourceMode { get; set; }
		public ReportParameterSourceType SourceType { get; set; }
		public List<KeyValuePair<string, string>> Choices { get; set; } = new List<KeyValuePair<string, string>>();
		public List<string> Selection { get; set; } = new List<string>();
	}

}

namespace evrilix.ListLabel23.Web
{
	/// <summary>
	/// Errors and dependencies of report parameters, in the form the viewer's client reads.
	/// </summary>
	public static class ReportParametersHelper
	{
		public class ReportParameterError
		{
			public ReportParameterError(string name, string errorText) { Name = name; ErrorText = errorText; }
			public string Name { get; }
			public string ErrorText { get; }
			public string FullErrorText => string.IsNullOrEmpty(Name) ? ErrorText : Name + ": " + ErrorText;
		}

		/// <summary>The errors as a JSON object of parameter name and error text.</summary>
		public static string GetSingleErrorsString(List<ReportParameterError> errors) =>
			JsonConvert.SerializeObject(errors.GroupBy(e => e.Name).ToDictionary(g => g.Key, g => string.Join(" ", g.Select(e => e.ErrorText))));

		/// <summary>The guids of the parameters that depend on the given one as a JSON array, or "" when none do.</summary>
		public static string GetReportParameterDependencies(string guid, List<ReportParameterWithData> reportParameters)
		{
			var dependents = reportParameters.Where(p => p.ParentGuid == guid).Select(p => p.Guid).ToList();
			return dependents.Count == 0 ? string.Empty : JsonConvert.SerializeObject(dependents);
		}
	}
}
