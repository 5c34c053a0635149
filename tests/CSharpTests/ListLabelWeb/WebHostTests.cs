/*
 * Starts the sample web host in a separate XSP process and drives its viewer and designer
 * endpoints over HTTP. IClassFixture shares one HostFixture among all tests of WebHostTests. It
 * launches the server once, polls Default.aspx until it answers, and kills the process on dispose.
 * Each test first renders the sample page, pulls an instance ID out of the markup with a regex and
 * builds endpoint URLs from it, so tests don't share viewer or designer state. DesignerClient runs
 * in its own AppDomain and reaches the host through the remote repository client.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using evrilix.ListLabel23.Repository;
using evrilix.ListLabel23.Web.WebDesigner.Client;
using Newtonsoft.Json.Linq;
using Xunit;

namespace ListLabelWeb
{
	/// <summary>Runs the 023 host (evrilix.ListLabel23.Web/host) on 127.0.0.1:8023 as its README starts it.</summary>
	public sealed class HostFixture : IDisposable
	{
		public const string Url = "http://127.0.0.1:8023/";
		private readonly Process _host;
		/// <summary>
		/// BaseAddress makes relative paths such as Default.aspx resolve against Url.
		/// </summary>
		public readonly HttpClient Http = new HttpClient { BaseAddress = new Uri(Url), Timeout = TimeSpan.FromMinutes(3) };

		public HostFixture()
		{
			// Walks up from the test assembly's folder until an ancestor contains the web project
			// folder. If none does, Parent turns null and the loop throws.
			var root = new DirectoryInfo(Path.GetDirectoryName(GetType().Assembly.Location));
			while (!Directory.Exists(Path.Combine(root.FullName, "evrilix.ListLabel23.Web"))) root = root.Parent;
			// Runs the referenced XSP server assembly under mono on loopback port 8023, serving
			// the project's host subfolder.
			_host = Process.Start(new ProcessStartInfo("mono", $"\"{typeof(Xsp4.Program).Assembly.Location}\" --address 127.0.0.1 --port 8023 --root \"{Path.Combine(root.FullName, "evrilix.ListLabel23.Web", "host")}\"") { UseShellExecute = false });
			// This desktop browser User-Agent goes with every request unless Get is given another
			// one.
			Http.DefaultRequestHeaders.TryAddWithoutValidation("User-Agent", "Mozilla/5.0 (X11; Linux x86_64; rv:120.0) Gecko/20100101 Firefox/120.0");
			// Tries once per second, up to 60 times, until the sample page answers with success.
			// If it never does, the constructor still returns and the tests fail on their own
			// requests.
			for (int i = 0; i < 60 && !Get("Default.aspx").IsSuccessStatusCode; i++) Thread.Sleep(1000);
		}

		public HttpResponseMessage Get(string url, string userAgent = null)
		{
			var request = new HttpRequestMessage(HttpMethod.Get, url);
			if (userAgent != null) request.Headers.TryAddWithoutValidation("User-Agent", userAgent);
			// A connection failure surfaces from .Result as AggregateException. It is turned into
			// a 503 response so the start-up poll keeps retrying instead of throwing.
			try { return Http.SendAsync(request).Result; }
			catch (AggregateException) { return new HttpResponseMessage(HttpStatusCode.ServiceUnavailable); }
		}

		public string Text(string url) => Get(url).Content.ReadAsStringAsync().Result;

		public HttpResponseMessage Post(string url, string body, string type) => Http.PostAsync(url, new StringContent(body, Encoding.UTF8, type)).Result;

		/// <summary>Renders the sample page and returns it: a new viewer and a new designer instance each time.</summary>
		public string Page() => Text("Default.aspx");

		public void Dispose()
		{
			// WaitForExit after Kill makes disposal wait until the server process has actually
			// ended.
			_host.Kill();
			_host.WaitForExit();
		}
	}

	public class WebHostTests : IClassFixture<HostFixture>
	{
		private readonly HostFixture _host;
		public WebHostTests(HostFixture host) { _host = host; }

		/// <summary>
		/// Returns the first capture group of the first match, or an empty string when nothing
		/// matches.
		/// </summary>
		private static string Find(string page, string pattern) => Regex.Match(page, pattern).Groups[1].Value;
		/// <summary>
		/// Builds a format string whose {0} is the controller action. For example,
		/// string.Format(viewer, "Page") gives cmbtapi/Html5Viewer/Page?instanceId=&lt;id&gt;, and
		/// callers append further parameters with &amp;.
		/// </summary>
		private static string Viewer(string page) => "cmbtapi/Html5Viewer/{0}?instanceId=" + Find(page, "data-instance=\"([^\"]+)\" data-api");
		/// <summary>
		/// Returns only the designer instance ID; callers add the WebDesigner route themselves.
		/// </summary>
		private static string Designer(string page) => Find(page, "class=\"ll-webdesigner\" data-instance=\"([^\"]+)\"");

		[Fact]
		public void ViewerServesPagesWithTheirCountAndComesBackFromDrillDown()
		{
			string viewer = Viewer(_host.Page());
			string page1 = _host.Text(string.Format(viewer, "Page") + "&pageNum=1&isBack=false");
			Assert.Contains("page1.png", page1);
			Assert.Equal("\"_2\"", _host.Text(string.Format(viewer, "PageCount")));
			// Moves the instance to page 2 first, so the later isBack request reports CurrentPage
			// 2.
			_host.Get(string.Format(viewer, "Page") + "&pageNum=2&isBack=false");
			// The form body "=" is one empty unnamed value, while data=x travels in the query.
			var drillDown = _host.Post(string.Format(viewer, "TriggerPrint") + "&data=x&pageNum=1&isDrillDown=true", "=", "application/x-www-form-urlencoded");
			Assert.Contains("page1.png", drillDown.Content.ReadAsStringAsync().Result);
			var back = _host.Get(string.Format(viewer, "Page") + "&pageNum=1&isBack=true");
			Assert.Equal("2", back.Headers.GetValues("CurrentPage").Single());
			Assert.Equal("2", back.Headers.GetValues("PageCount").Single());
			// The image src starts with a slash and has HTML-escaped ampersands. The slash is
			// dropped so the path resolves against BaseAddress, and &amp; becomes & again.
			var picture = _host.Get(Find(page1, "src=\"/([^\"]+)\"").Replace("&amp;", "&"));
			Assert.Equal("image/png", picture.Content.Headers.ContentType.MediaType);
		}

		[Fact]
		public void TriggerPrintTakesReportParametersAndRejectsBadOnes()
		{
			string viewer = Viewer(_host.Page());
			string print = string.Format(viewer, "TriggerPrint") + "&data=&pageNum=1&isDrillDown=false";
			// Report parameter values travel as a URL-escaped JSON object in the unnamed form
			// field.
			var printed = _host.Post(print, "=" + Uri.EscapeDataString("{\"Referenz\":\"R-77\"}"), "application/x-www-form-urlencoded");
			Assert.Contains("page1.png", printed.Content.ReadAsStringAsync().Result);
			// Exporting to TXT makes the downloaded output searchable for the parameter value.
			_host.Get(string.Format(viewer, "TriggerExport") + "&target=TXT&data=");
			Assert.Contains("R-77", _host.Text(string.Format(viewer, "Download") + "&target=TXT"));
			// An empty Referenz is refused, and the response names the parameter in its rp-errors
			// header.
			var rejected = _host.Post(print, "=" + Uri.EscapeDataString("{\"Referenz\":\"\"}"), "application/x-www-form-urlencoded");
			Assert.Contains("Referenz", rejected.Headers.GetValues("rp-errors").Single());
		}

		[Fact]
		public void ExportedPdfIsDownloaded()
		{
			string viewer = Viewer(_host.Page());
			Assert.Equal(HttpStatusCode.OK, _host.Get(string.Format(viewer, "TriggerExport") + "&target=PDF&data=").StatusCode);
			var pdf = _host.Get(string.Format(viewer, "Download") + "&target=PDF");
			Assert.Equal("export.pdf", pdf.Content.Headers.ContentDisposition.FileName);
			// Only the first four bytes are read; %PDF is the header every PDF file begins with.
			Assert.StartsWith("%PDF", Encoding.ASCII.GetString(pdf.Content.ReadAsByteArrayAsync().Result, 0, 4));
		}

		[Fact]
		public void CleanedUpAndUnknownInstancesAreGone()
		{
			string viewer = Viewer(_host.Page());
			// After Cleanup the instance ID answers 410 Gone, the same as the random,
			// never-created ID below.
			_host.Get(string.Format(viewer, "Cleanup"));
			Assert.Equal(HttpStatusCode.Gone, _host.Get(string.Format(viewer, "Page") + "&pageNum=1&isBack=false").StatusCode);
			Assert.Equal(HttpStatusCode.Gone, _host.Get("cmbtapi/Html5Viewer/TriggerExport?instanceId=" + Guid.NewGuid() + "&target=PDF&data=").StatusCode);
		}

		[Fact]
		public void DesignerReadsTablesRowsAndRelationsOfTheHostsProvider()
		{
			// Keeps {0} for the action. Formatting with the literal "{0}" below keeps the
			// placeholder, so the table segment can follow it:
			// WebDesigner/WebDesigner/{0}/<id>/<TG>.
			string page = _host.Page(), designer = "WebDesigner/WebDesigner/{0}/" + Designer(page);
			Assert.Contains("<h3>Web Designer</h3>", page);
			var tables = JArray.Parse(_host.Text(string.Format(designer, "GetTables")));
			// The entry is picked by its TN value; its TG and DG values are then used as route
			// segments.
			var scans = tables.Single(t => (string)t["TN"] == "Scans");
			string table = string.Format(designer, "{0}") + "/" + scans["TG"];
			// After this descending sort the first row's third column is expected to read 60.
			Assert.True(_host.Post(string.Format(table, "ApplySort"), "[\"Quantity DESC\"]", "application/json").IsSuccessStatusCode);
			// The extra GUID segment is fresh per request. The assertion expects all 60 rows to
			// come back with a MaximumRecordCount of -1.
			var rows = JObject.Parse(_host.Post(string.Format(table, "GetNextRowsForTable") + "/" + Guid.NewGuid() + "/True", "{\"MaximumRecordCount\":-1}", "application/json").Content.ReadAsStringAsync().Result);
			Assert.Equal(60, rows["Rows"].Count());
			Assert.Equal(60, (int)rows["Rows"][0]["Columns"][2]["C"]);
			var relations = JArray.Parse(_host.Text(string.Format(designer, "GetRelations") + "/" + scans["DG"]));
			Assert.Equal("Orders2Scans", (string)relations.Single()["RN"]);
		}

		[Fact]
		public void DesignerFiltersAreClearedByEmptyOnes()
		{
			string designer = "WebDesigner/WebDesigner/{0}/" + Designer(_host.Page());
			var scans = JArray.Parse(_host.Text(string.Format(designer, "GetTables"))).Single(t => (string)t["TN"] == "Scans");
			// Posts a single filter under the given JSON key with mrc -1 and counts the returned
			// rows, so "f" and "afe" are checked as separate options.
			int Rows(string option, string filter) => JObject.Parse(_host.Post(string.Format(designer, "GetNextRowsForTable") + "/" + scans["TG"] + "/" + Guid.NewGuid() + "/True",
				"{\"" + option + "\":\"" + filter + "\",\"mrc\":-1}", "application/json").Content.ReadAsStringAsync().Result)["Rows"].Count();
			Assert.Equal(1, Rows("f", "Barcode=4711-7"));
			// An empty filter replaces the previous one and the count returns to all 60 rows.
			Assert.Equal(60, Rows("f", ""));
			Assert.Equal(10, Rows("afe", "Quantity > 50"));
			Assert.Equal(60, Rows("afe", ""));
		}

		[Fact]
		public void DesignerClientUsesTheRepositoryOfItsSession()
		{
			string instance = Designer(_host.Page());
			// The designer client is a desktop program of its own: it runs in its own domain here, since its
			// System.Web helpers switch a process's configuration system to the web one.
			var domain = AppDomain.CreateDomain("designer client", null, AppDomain.CurrentDomain.SetupInformation);
			var client = (DesignerClient)domain.CreateInstanceAndUnwrap(typeof(DesignerClient).Assembly.FullName, typeof(DesignerClient).FullName);
			// The config text comes from the host for this designer instance, and Run uses its
			// repository settings.
			client.Run(_host.Text("WebDesignerHandler/WebDesignerHandler/GetConfigFile/" + instance));
			// Repository calls with an unknown session ID answer 410 Gone, both for listing and
			// for storing.
			Assert.Equal(HttpStatusCode.Gone, _host.Get("WebDesignerHandler/WebDesignerRepository/GetItems/" + Guid.NewGuid()).StatusCode);
			Assert.Equal(HttpStatusCode.Gone, _host.Post("WebDesignerHandler/WebDesignerRepository/StoreItemContent/" + Guid.NewGuid(),
				"{\"InternalID\":\"repository://{00000000-0000-4000-8000-000000000023}\",\"Descriptor\":\"Copy\",\"Type\":\"LST\",\"Payload\":\"AQID\"}", "application/json").StatusCode);
		}

		[Fact]
		public void AjaxViewerServesPageImages()
		{
			// The AJAX viewer's first page image is found by its llpage_..._1.pic name in the
			// markup.
			string image = Find(_host.Page(), "src=\"(llpage_[^\"]+_1\\.pic)\"");
			var response = _host.Get(image);
			Assert.Equal(HttpStatusCode.OK, response.StatusCode);
			// 0x89 is the first byte of the PNG file signature.
			Assert.Equal(0x89, response.Content.ReadAsByteArrayAsync().Result[0]);
		}

		[Fact]
		public void ActiveXViewerIsAnObjectForInternetExplorerOnly()
		{
			// A Trident User-Agent gets the viewer as an object element with a class ID. The
			// fixture's default Firefox agent gets an embed element instead.
			string ie = _host.Get("Default.aspx", "Mozilla/5.0 (Windows NT 10.0; Trident/7.0; rv:11.0) like Gecko").Content.ReadAsStringAsync().Result;
			Assert.Contains("classid=\"CLSID:28EBE213-E7C7-11D0-B183-0040E994B58E\"", ie);
			Assert.Contains("<embed id=\"activex\" name=\"activex\" class=\"\" style=\"height:300px;width:400px\" src=\"/report.ll\" type=\"application/ll\">", _host.Page());
		}

		[Fact]
		public void PageWithoutUserAgentGetsTheEmbeddedViewer()
		{
			// A new HttpClient sends no User-Agent header, and the page still renders the embed
			// element.
			using (var http = new HttpClient())
				Assert.Contains("<embed id=\"activex\"", http.GetStringAsync(HostFixture.Url + "Default.aspx").Result);
		}
	}

	/// <summary>
	/// Created inside a separate AppDomain. Only the config string goes in, and failures come back
	/// as assertion exceptions.
	/// </summary>
	public class DesignerClient : MarshalByRefObject
	{
		public void Run(string configFile)
		{
			var config = new ConfigFileParser();
			config.ParseLLDescFile(configFile);
			// The config must be valid and enable a file repository; its FileRepositoryOptions
			// configure the remote repository below.
			Assert.True(config.IsValid && config.UseFileRepository);
			var repository = new WebDesignerRemoteRepository(new SelratecHttpClient(), config.FileRepositoryOptions);
			// The session's repository already lists the initial project named in the config.
			Assert.Contains(repository.GetAllItems(), i => i.InternalID == config.FileRepositoryInitialProject);
			const string id = "repository://{00000000-0000-4000-8000-000000000023}";
			// Stores three bytes under a fixed ID with a null second argument; LoadItem must
			// return the same bytes.
			repository.CreateOrUpdateItem(new WebdesignerRepositoryItem(new RepositoryItem(id, "Copy", "LST", DateTime.UtcNow)), null, new MemoryStream(new byte[] { 1, 2, 3 }));
			Assert.Equal(new byte[] { 1, 2, 3 }, repository.LoadItem(id, CancellationToken.None));
		}
	}
}
