/*
 * Renders two web viewers without a web server and checks their markup. The first is the HTML5
 * viewer's report-parameter HTML for a freshly created project. The second is the MVC viewer's
 * hidden fields for a request whose browser reports ActiveX support. Each test creates a separate
 * AppDomain and builds its helper there as a MarshalByRefObject, so only the returned string
 * crosses back into the test's domain.
 */
using System;
using System.IO;
using Xunit;

namespace ListLabelWeb
{
	using evrilix.ListLabel23;
	using evrilix.ListLabel23.Dom;
	using evrilix.ListLabel23.Web;

	public class Html5ViewerTests
	{
		[Fact]
		public void InitReportParametersRendersTheParametersOfTheProject()
		{
			// The viewer's System.Web helpers switch a process's configuration system to the web one: it runs in its own domain.
			var domain = AppDomain.CreateDomain("html5 viewer", null, AppDomain.CurrentDomain.SetupInformation);
			var viewer = (Html5Viewer)domain.CreateInstanceAndUnwrap(typeof(Html5Viewer).Assembly.FullName, typeof(Html5Viewer).FullName);
			Assert.Contains("<h4 style='margin-bottom: 0.5em;'>Storage place</h4><div id='rp-control-@Lager'", viewer.InitReportParameters());
		}

		[Fact]
		public void MvcWebViewerTakesEnabledApartFromTheToolbar()
		{
			var domain = AppDomain.CreateDomain("mvc viewer", null, AppDomain.CurrentDomain.SetupInformation);
			string viewer = ((MvcViewer)domain.CreateInstanceAndUnwrap(typeof(MvcViewer).Assembly.FullName, typeof(MvcViewer).FullName)).Render();
			Assert.Contains("name=\"ToolbarEnabled\" value=\"True\"", viewer);
			// The two fields are checked separately: the toolbar field is True while the viewer's
			// own Enabled field is False.
			Assert.Contains("name=\"Enabled\" value=\"False\"", viewer);
		}
	}

	public class MvcViewer : MarshalByRefObject
	{
		/// <summary>The MVC viewer's markup for Internet Explorer with the default options.</summary>
		public string Render()
		{
			// HtmlHelper needs a ViewContext carrying an HttpContext. The nested classes supply
			// just a request whose browser capabilities override ActiveXControls to true.
			var html = new System.Web.Mvc.HtmlHelper(new System.Web.Mvc.ViewContext { HttpContext = new ActiveXContext() }, new System.Web.Mvc.ViewPage());
#pragma warning disable 618
			return html.ListLabelMvcWebViewer(new ViewerOptions { FileUrl = "/report.ll" }).ToString();
#pragma warning restore 618
		}

		/// <summary>
		/// HttpContextBase, HttpRequestBase and HttpBrowserCapabilitiesBase are chained here. Each
		/// overrides only the single member the next step reads.
		/// </summary>
		private class ActiveXContext : System.Web.HttpContextBase
		{
			public override System.Web.HttpRequestBase Request { get; } = new ActiveXRequest();
		}

		private class ActiveXRequest : System.Web.HttpRequestBase
		{
			public override System.Web.HttpBrowserCapabilitiesBase Browser { get; } = new ActiveXBrowser();
		}

		private class ActiveXBrowser : System.Web.HttpBrowserCapabilitiesBase
		{
			public override bool ActiveXControls => true;
		}
	}

	public class Html5Viewer : MarshalByRefObject
	{
		/// <summary>The controller's answer to InitReportParameters for a viewer of a project with one report parameter.</summary>
		public string InitReportParameters()
		{
			// A GUID file name keeps each run's project apart. The finally block below deletes it
			// once the controller has answered.
			string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".lst");
			using (var ll = new ListLabel())
			using (var project = new ProjectList(ll))
			{
				project.Open(file, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
				// The prompt carries its own double quotes; the heading asserted in the test shows
				// the text without them.
				new ReportParameter(project.ReportParameters) { Identifier = "@Lager", Prompt = "\"Storage place\"" };
				project.Save();
			}
			// The controller obtains its ListLabel instance through this static event. The handler
			// supplies a new instance and the temp directory as the export path.
			Html5ViewerConfig.OnListLabelRequest += (s, e) => { e.NewInstance = new ListLabel(); e.ExportPath = Path.GetTempPath(); };
			try
			{
				// The result of CreateInstance for the project file is passed straight into
				// InitReportParameters, and .Result waits synchronously for the response body.
				return new Html5ViewerController().InitReportParameters(Html5ViewerController.CreateInstance(file, new Html5ViewerOptions())).Content.ReadAsStringAsync().Result;
			}
			finally
			{
				File.Delete(file);
			}
		}
	}
}
