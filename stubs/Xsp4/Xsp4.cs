// Stand-in for xsp4 (Debian's mono-xsp4 4.2 no longer loads on this Mono: its server class needs TLS types that
// Mono.Security dropped). Same start options: serves the ASP.NET application in --root (default: the current folder)
// on --address:--port through HttpListener and the runtime's own request processing (HttpRuntime.ProcessRequest).
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace Xsp4
{
	public static class Program
	{
		public static void Main(string[] args)
		{
			string Option(string name, string fallback) { int i = Array.IndexOf(args, name); return i >= 0 && i + 1 < args.Length ? args[i + 1] : fallback; }
			string root = Path.GetFullPath(Option("--root", "."));
			string prefix = "http://" + Option("--address", "127.0.0.1") + ":" + Option("--port", "8080") + "/";
			// The application's domain loads this assembly from the application's bin folder.
			string bin = Path.Combine(root, "bin"), self = typeof(Program).Assembly.Location;
			Directory.CreateDirectory(bin);
			File.Copy(self, Path.Combine(bin, Path.GetFileName(self)), true);
			Console.WriteLine("Listening on " + prefix + " (root " + root + ")");
			// A changed Global.asax, Web.config or bin unloads the application's domain: then a new one is made.
			var supervisor = new Supervisor();
			while (true)
			{
				var host = (Listener)ApplicationHost.CreateApplicationHost(typeof(Listener), "/", root);
				host.Start(prefix, supervisor);
				supervisor.Unloaded.WaitOne();
			}
		}
	}

	/// <summary>Told by the application's domain when it goes.</summary>
	public sealed class Supervisor : MarshalByRefObject
	{
		public readonly AutoResetEvent Unloaded = new AutoResetEvent(false);
		public override object InitializeLifetimeService() => null;
		public void DomainUnloading() => Unloaded.Set();
	}

	/// <summary>Runs in the application's domain: takes the requests and hands each to the ASP.NET runtime.</summary>
	public sealed class Listener : MarshalByRefObject
	{
		private HttpListener _listener;

		public override object InitializeLifetimeService() => null;

		public void Start(string prefix, Supervisor supervisor)
		{
			_listener = new HttpListener();
			_listener.Prefixes.Add(prefix);
			_listener.Start();
			AppDomain.CurrentDomain.DomainUnload += (s, e) => { _listener.Close(); supervisor.DomainUnloading(); };
			new Thread(() =>
			{
				try
				{
					while (_listener.IsListening)
					{
						var context = _listener.GetContext();
						ThreadPool.QueueUserWorkItem(_ => HttpRuntime.ProcessRequest(new WorkerRequest(context)));
					}
				}
				catch (HttpListenerException) { }
				catch (ObjectDisposedException) { }
			}) { IsBackground = true }.Start();
		}
	}

	/// <summary>One request of HttpListener in the form the ASP.NET runtime reads and answers.</summary>
	internal sealed class WorkerRequest : SimpleWorkerRequest
	{
		private readonly HttpListenerContext _context;

		public WorkerRequest(HttpListenerContext context) : base(context.Request.Url.AbsolutePath.TrimStart('/'), context.Request.Url.Query.TrimStart('?'), null)
		{
			_context = context;
		}

		private HttpListenerRequest Request => _context.Request;
		public override string GetUriPath() => Request.Url.AbsolutePath;
		public override string GetRawUrl() => Request.RawUrl;
		public override string GetHttpVerbName() => Request.HttpMethod;
		// HTTP/1.0 keeps the runtime from framing chunks itself: HttpListener chunks the answer where it has to.
		public override string GetHttpVersion() => "HTTP/1.0";
		public override string GetRemoteAddress() => Request.RemoteEndPoint.Address.ToString();
		public override int GetRemotePort() => Request.RemoteEndPoint.Port;
		public override string GetLocalAddress() => Request.LocalEndPoint.Address.ToString();
		public override int GetLocalPort() => Request.LocalEndPoint.Port;
		public override string GetServerName() => Request.Url.Host;
		public override string GetKnownRequestHeader(int index) => Request.Headers[GetKnownRequestHeaderName(index)];
		public override string GetUnknownRequestHeader(string name) => Request.Headers[name];
		public override string[][] GetUnknownRequestHeaders() =>
			Request.Headers.AllKeys.Where(k => GetKnownRequestHeaderIndex(k) < 0).Select(k => new[] { k, Request.Headers[k] }).ToArray();
		public override byte[] GetPreloadedEntityBody() => null;
		public override bool IsEntireEntityBodyIsPreloaded() => false;
		public override int ReadEntityBody(byte[] buffer, int size) => Request.InputStream.Read(buffer, 0, size);
		public override int ReadEntityBody(byte[] buffer, int offset, int size) => Request.InputStream.Read(buffer, offset, size);

		public override void SendStatus(int statusCode, string statusDescription)
		{
			_context.Response.StatusCode = statusCode;
			_context.Response.StatusDescription = statusDescription;
		}

		public override void SendKnownResponseHeader(int index, string value) => SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);

		public override void SendUnknownResponseHeader(string name, string value)
		{
			if (name.Equals("Content-Length", StringComparison.OrdinalIgnoreCase)) _context.Response.ContentLength64 = long.Parse(value);
			else if (name.Equals("Connection", StringComparison.OrdinalIgnoreCase) || name.Equals("Transfer-Encoding", StringComparison.OrdinalIgnoreCase)) { }
			else _context.Response.Headers.Add(name, value);
		}

		public override void SendResponseFromMemory(byte[] data, int length) => _context.Response.OutputStream.Write(data, 0, length);

		public override void SendResponseFromFile(string filename, long offset, long length)
		{
			using (var file = File.OpenRead(filename))
			{
				file.Position = offset;
				var buffer = new byte[length];
				int read = file.Read(buffer, 0, buffer.Length);
				SendResponseFromMemory(buffer, read);
			}
		}

		public override void SendResponseFromFile(IntPtr handle, long offset, long length) => throw new NotSupportedException();
		public override void FlushResponse(bool finalFlush) => _context.Response.OutputStream.Flush();
		public override void EndOfRequest() => _context.Response.Close();
	}
}
