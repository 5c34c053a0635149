// Stand-in for the web shop's order login URL that 016 AddOnGalviZa posts to: an HttpListener on
// loopback that takes the JSON order {"user","pwd","articles":[[article,qty],...]}, checks user and
// password against those it was started with and answers {"status","msg"} from the order (an article
// without a quantity, or with one that is not a number, refuses it).
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace GalviZaShop
{
    public class Shop : IDisposable
    {
        readonly HttpListener listener = new HttpListener();
        public readonly string Url;

        public Shop(int port, string user, string password)
        {
            Url = "http://127.0.0.1:" + port + "/order/";
            listener.Prefixes.Add(Url);
            listener.Start();
            new Thread(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext c;
                    try { c = listener.GetContext(); } catch { return; }
                    var refused = new JObject { ["status"] = "error", ["msg"] = "Order refused: an article has no quantity" };
                    JObject order, reply;
                    // A quantity that is not a number leaves the order unreadable: it is refused as one without quantity.
                    try { order = JObject.Parse(new StreamReader(c.Request.InputStream).ReadToEnd()); }
                    catch (JsonReaderException) { order = null; }
                    if (order == null)
                        reply = refused;
                    else
                    {
                        var lines = (JArray)order["articles"];
                        var articles = lines.Where(a => a.Count() > 1).Select(a => (string)a[0] + " x " + (string)a[1]).ToList();
                        reply = (string)order["user"] == user && (string)order["pwd"] == password
                            ? articles.Count < lines.Count
                                ? refused
                                : new JObject { ["status"] = "success", ["msg"] = "Order received: " + string.Join(", ", articles) }
                            : new JObject { ["status"] = "error", ["msg"] = "Login failed for " + order["user"] };
                    }
                    using (var w = new StreamWriter(c.Response.OutputStream))
                    {
                        c.Response.ContentType = "application/json";
                        w.Write(reply.ToString());
                    }
                }
            }) { IsBackground = true }.Start();
        }

        public void Dispose() => listener.Close();

        // mono GalviZaShop.exe port user password
        static void Main(string[] args)
        {
            var s = new Shop(int.Parse(args[0]), args[1], args[2]);
            Console.WriteLine("Shop stand-in at " + s.Url);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
