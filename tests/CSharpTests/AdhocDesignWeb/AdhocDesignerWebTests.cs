/*
 * Integration tests for the ad hoc designer's web front end, run against a real host process.
 * HostFixture starts the host once per test class through xUnit's class fixture and shares one
 * HttpClient without automatic redirects. It retries requests while the host comes up and kills
 * the process on disposal. Each test gets a fresh session through NewSession, whose id is read
 * from the redirect of the root URL. The tests then call controller actions under the designer's
 * route prefix and check the JSON, HTML, CSS or PNG answers.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Threading;
using Xunit;

namespace AdhocDesignWeb
{
	/// <summary>Runs the 022 host (evrilix.ListLabel23.AdhocDesign.Web/host) on 127.0.0.1:8122 as its README starts it.</summary>
	public sealed class HostFixture : IDisposable
	{
		private readonly Process _host;
		/// <summary>
		/// Redirects are not followed, so NewSession can read the Location header of the root's
		/// redirect. The two-minute timeout leaves room for slow first requests.
		/// </summary>
		public readonly HttpClient Http = new HttpClient(new HttpClientHandler { AllowAutoRedirect = false }) { BaseAddress = new Uri("http://127.0.0.1:8122/"), Timeout = TimeSpan.FromMinutes(2) };

		public HostFixture()
		{
			// Walks up from the test assembly's folder until a folder contains the web project. If
			// no ancestor does, root becomes null and the loop throws NullReferenceException.
			var root = new DirectoryInfo(Path.GetDirectoryName(GetType().Assembly.Location));
			while (!Directory.Exists(Path.Combine(root.FullName, "evrilix.ListLabel23.AdhocDesign.Web"))) root = root.Parent;
			// The host runs under mono from the Xsp4 assembly and serves the web project's host
			// folder. CUPS_SERVER is set only in the child process's environment.
			_host = Process.Start(new ProcessStartInfo("mono", $"\"{typeof(Xsp4.Program).Assembly.Location}\" --address 127.0.0.1 --port 8122 --root \"{Path.Combine(root.FullName, "evrilix.ListLabel23.AdhocDesign.Web", "host")}\"") { UseShellExecute = false, EnvironmentVariables = { ["CUPS_SERVER"] = "/tmp/cups022/cups.sock" } });
		}

		/// <summary>Sends a request, again while the host starts (or restarts its application): up to a minute.</summary>
		public HttpResponseMessage Send(HttpMethod method, string url, string[] form = null, string header = null)
		{
			// Only an AggregateException, which wraps a failed SendAsync when .Result is read, is
			// retried, with one second between tries. Once i reaches 60 the exception filter is
			// false and the exception propagates. HTTP error statuses are returned, not retried.
			for (int i = 0; ; i++)
			{
				var request = new HttpRequestMessage(method, url);
				// form holds alternating names and values, so {"json", Upload} becomes the single
				// field json=Upload. An odd last entry is ignored, and a repeated name makes
				// ToDictionary throw.
				if (form != null) request.Content = new FormUrlEncodedContent(Enumerable.Range(0, form.Length / 2).ToDictionary(k => form[2 * k], k => form[2 * k + 1]));
				// The header is split at colons: "Accept-Encoding:gzip" gives the name
				// Accept-Encoding and the value gzip. A value that itself contains a colon would
				// be cut at that colon.
				if (header != null) request.Headers.Add(header.Split(':')[0], header.Split(':')[1]);
				try { return Http.SendAsync(request).Result; }
				catch (AggregateException) when (i < 60) { Thread.Sleep(1000); }
			}
		}

		/// <summary>A new designer session over the host's sample data: its id.</summary>
		public string NewSession() => Get("").Headers.Location.OriginalString.Split('/').Last();

		public HttpResponseMessage Get(string url, string header = null) => Send(HttpMethod.Get, url, null, header);

		public string Text(string url) => Get(url).Content.ReadAsStringAsync().Result;

		public HttpResponseMessage Post(string url, params string[] form) => Send(HttpMethod.Post, url, form);

		public void Dispose()
		{
			// WaitForExit after Kill ensures the process has ended before disposal returns.
			_host.Kill();
			_host.WaitForExit();
		}
	}

	public class AdhocDesignerWebTests : IClassFixture<HostFixture>
	{
		/// <summary>
		/// Route prefix of the designer's controller, put before every action URL.
		/// </summary>
		private const string D = "SelratecAdhocDesigner/";
		// An upload as the browser-side designer sends it: a list of the orders' items.
		private const string Upload = "{\"Project\":{\"$type\":\"SimpleTableProject\",\"Title\":\"Items\",\"TableDefinition\":{\"SourceTablePath\":\"Customers();Orders(Customers2Orders)\",\"AutoFilterDefinitions\":[],"
			+ "\"DataLines\":[{\"ColumnDefinitions\":[{\"$type\":\"DataColumnDefinitionText\",\"TableName\":\"Orders\",\"ColumnName\":\"Item\",\"HeaderColumnName\":\"Item\",\"Width\":50}]}]}}}";
		private readonly HostFixture _host;
		private readonly string _id;

		/// <summary>
		/// xUnit creates a new instance of the test class for each test, so every test works in its
		/// own new session on the shared host.
		/// </summary>
		public AdhocDesignerWebTests(HostFixture host) { _host = host; _id = host.NewSession(); }

		[Fact]
		public void DesignerShowsTheProjectAndServesItsStylesheet()
		{
			string page = _host.Text(D + "Designer/" + _id);
			// The project JSON is embedded HTML-encoded in the page, hence the &quot; entities; a
			// new session's project is titled Orders.
			Assert.Contains("&quot;Title&quot;:&quot;Orders&quot;", page);
			Assert.Contains("/SelratecAdhocDesigner/GetDataStructure/" + _id, page);
			Assert.Contains("PreviewImagePanel_CancelPreview", page);
			// Takes the text after the first stylesheet href="/ up to the next quote. The bundled
			// CSS must be served as text/css, while the unbundled file name must give 404.
			string css = page.Split(new[] { "stylesheet\" href=\"/" }, StringSplitOptions.None)[1].Split('"')[0];
			var style = _host.Get(css);
			Assert.Equal("text/css", style.Content.Headers.ContentType.MediaType);
			Assert.Contains("font-family", style.Content.ReadAsStringAsync().Result);
			Assert.Equal(HttpStatusCode.NotFound, _host.Get(css.Replace("AdhocDesigner.bundle.css", "Styles.AdhocDesigner.css")).StatusCode);
		}

		[Fact]
		public void GetProjectAnswersTheNewProject() =>
			Assert.Contains("\"$type\":\"GetProjectResponse\",\"Project\":{\"$type\":\"SimpleTableProject\"", _host.Text(D + "GetProject/" + _id));

		[Fact]
		public void GetDataStructureListsTablesAndRelation()
		{
			string json = _host.Text(D + "GetDataStructure/" + _id);
			Assert.Contains("\"TableName\":\"Orders\"", json);
			Assert.Contains("\"RelationName\":\"Customers2Orders\"", json);
		}

		[Fact]
		public void GetTableDetailsListsTheColumns() =>
			Assert.Contains("\"Name\":\"Amount\"", _host.Text(D + "GetTableDetails/" + _id + "?tableIdentifier=Orders"));

		[Fact]
		public void GetServerParametersListsPaperSizesAndSchemes()
		{
			string json = _host.Text(D + "GetServerParameters/" + _id);
			Assert.Contains("\"A4|A4 (210mm x 297mm)\"", json);
			Assert.Contains("\"ColorSchemeNames\":[\"", json);
			Assert.Contains("\"ErrorMessage\":null", json);
		}

		[Fact]
		public void CreatePreviewImageLinksThePngThatPreviewImageSendsCompressed()
		{
			// Posts the upload as the json field with allowSvg=false; PreviewImageLink is cut out
			// of the answer the same way as the stylesheet path.
			string json = _host.Post(D + "CreatePreviewImage/" + _id, "json", Upload, "allowSvg", "false").Content.ReadAsStringAsync().Result;
			string link = json.Split(new[] { "\"PreviewImageLink\":\"/" }, StringSplitOptions.None)[1].Split('"')[0];
			// The client has no automatic decompression, so the gzip body is decompressed by hand
			// and must begin with the PNG signature bytes.
			var image = _host.Get(link, "Accept-Encoding:gzip");
			Assert.Equal("image/png", image.Content.Headers.ContentType.MediaType);
			var png = new MemoryStream();
			new GZipStream(image.Content.ReadAsStreamAsync().Result, CompressionMode.Decompress).CopyTo(png);
			Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, png.ToArray().Take(4));
		}

		[Fact]
		public void SavedProjectIsTheSessionsProject()
		{
			// SaveProject answers a plain "ok". The following GetProject must show the uploaded
			// title and a UsedIdentifiersFromLastSave object filled in by the save.
			Assert.Equal("ok", _host.Post(D + "SaveProject/" + _id, "json", Upload).Content.ReadAsStringAsync().Result);
			string json = _host.Text(D + "GetProject/" + _id);
			Assert.Contains("\"Title\":\"Items\"", json);
			Assert.Contains("\"UsedIdentifiersFromLastSave\":{", json);
		}

		[Fact]
		public void CancelCurrentJobAnswersOk() => Assert.Equal("ok", _host.Post(D + "CancelCurrentJob/" + _id).Content.ReadAsStringAsync().Result);

		[Fact]
		public void SessionClosedWithoutDelayEndsAtOnce()
		{
			Assert.Equal("ok", _host.Text(D + "TouchSession/" + _id));
			// With delaySecs 0 the session ends at once, so the next GetProject answers 500 with a
			// null project.
			Assert.Equal("ok", _host.Post(D + "CloseSession/" + _id, "delaySecs", "0").Content.ReadAsStringAsync().Result);
			var answer = _host.Get(D + "GetProject/" + _id);
			Assert.Equal(HttpStatusCode.InternalServerError, answer.StatusCode);
			Assert.Contains("\"Project\":null", answer.Content.ReadAsStringAsync().Result);
		}

		[Fact]
		public void UnknownSessionAnswersTheControllersJsonError()
		{
			// With the X-Requested-With header, an unknown session id is answered with status 500
			// and a JSON object that starts with ErrorMessage.
			var answer = _host.Get(D + "GetDataStructure/" + Guid.NewGuid(), "X-Requested-With:XMLHttpRequest");
			Assert.Equal(HttpStatusCode.InternalServerError, answer.StatusCode);
			Assert.StartsWith("{\"ErrorMessage\":", answer.Content.ReadAsStringAsync().Result);
		}
	}
}
