// Stand-in for the B2B SOAP web service (namespace urn:ActionWebService) that 012's client calls:
// an HttpListener on loopback answering CheckForExistingUser, GetMaterialsInfo and OrderCreate
// from the users, materials and orders it holds; a wrong ws_id/token gets the error result.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Xml.Linq;

namespace B2bWs
{
    public class Material { public string Description, Unit; public decimal Price, Stock; }

    public class Server : IDisposable
    {
        static readonly XNamespace Ns = "urn:ActionWebService", Env = "http://schemas.xmlsoap.org/soap/envelope/";
        readonly HttpListener listener = new HttpListener();
        public string Url, WsId, Token, Currency = "EUR";
        public HashSet<string> Users = new HashSet<string>();
        public Dictionary<string, Material> Materials = new Dictionary<string, Material>();
        public List<XElement> Orders = new List<XElement>();

        // Holds a user "demo" and materials M-100, M-200; ws_id "WS1", token "TOKEN1" unless given.
        public Server(int port, string wsId = "WS1", string token = "TOKEN1")
        {
            WsId = wsId; Token = token;
            Users.Add("demo");
            Materials["M-100"] = new Material { Description = "Screw", Unit = "PC", Price = 0.25m, Stock = 1000 };
            Materials["M-200"] = new Material { Description = "Bolt", Unit = "PC", Price = 1.5m, Stock = 20 };
            Url = "http://127.0.0.1:" + port + "/b2b_ws/api";
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext c;
                try { c = listener.GetContext(); } catch { return; }
                XElement call = XDocument.Load(c.Request.InputStream).Descendants(Env + "Body").Elements().First();
                XElement ret;
                try { ret = Answer(call); } catch (Exception ex) { ret = Result("9", ex.Message); }
                var doc = new XElement(Env + "Envelope", new XElement(Env + "Body",
                    new XElement(Ns + (call.Name.LocalName + "Response"), ret)));
                using (var w = new StreamWriter(c.Response.OutputStream))
                {
                    c.Response.ContentType = "text/xml; charset=utf-8";
                    w.Write(doc.ToString(SaveOptions.DisableFormatting));
                }
            }
        }

        static string Arg(XElement call, string name) => (string)call.Elements().FirstOrDefault(e => e.Name.LocalName == name);

        static XElement Result(string code, string message, params object[] more) =>
            new XElement(Ns + "return", new XElement(Ns + "return_code", code), new XElement(Ns + "message", message), more);

        static XElement Msg(string text) => new XElement(Ns + "error", new XElement(Ns + "message", text));

        XElement Answer(XElement call)
        {
            if (Arg(call, "ws_id") != WsId || Arg(call, "token") != Token) return Result("1", "Invalid ws_id or token");
            var lines = call.Elements().Where(e => e.Name.LocalName == "materials" || e.Name.LocalName == "items").Elements()
                .Select(e => new { Mat = Arg(e, "material"), Qty = decimal.Parse(Arg(e, "quantity") ?? "1", CultureInfo.InvariantCulture) }).ToList();
            switch (call.Name.LocalName)
            {
                case "CheckForExistingUser":
                    bool known = Users.Contains(Arg(call, "user_id"));
                    return Result("0", known ? "User exists" : "User not found", new XElement(Ns + "return_value", known ? "X" : ""));
                case "GetMaterialsInfo":
                    return Result("0", "", new XElement(Ns + "materials_info", lines.Select(l =>
                    {
                        var info = new XElement(Ns + "WsMaterialInfo", new XElement(Ns + "material", l.Mat));
                        if (!Materials.TryGetValue(l.Mat, out Material m)) { info.Add(Msg("Material " + l.Mat + " not found")); return info; }
                        info.Add(new XElement(Ns + "description", m.Description), new XElement(Ns + "currency", Currency), new XElement(Ns + "unit", m.Unit),
                            new XElement(Ns + "availability", new XElement(Ns + "WsAvailabilityInfo", new XElement(Ns + "quantity", Num(m.Stock)), new XElement(Ns + "sales_uom", m.Unit))),
                            new XElement(Ns + "price_infos", Price(m.Price, l.Qty)));
                        return info;
                    })));
                case "OrderCreate":
                    var missing = lines.FirstOrDefault(l => !Materials.ContainsKey(l.Mat));
                    if (missing != null) return Result("1", "Material " + missing.Mat + " not found");
                    var items = lines.Select((l, i) => new XElement(Ns + "WsOrderItem", new XElement(Ns + "item_number", (i + 1) * 10),
                        new XElement(Ns + "material", l.Mat), new XElement(Ns + "quantity", Num(l.Qty)), new XElement(Ns + "unit", Materials[l.Mat].Unit),
                        new XElement(Ns + "availability", Materials[l.Mat].Stock >= l.Qty ? "available" : "not available"),
                        new XElement(Ns + "price_infos", Price(Materials[l.Mat].Price, l.Qty)))).ToList();
                    string docNumber = (4500000001 + Orders.Count).ToString();
                    var order = Result("0", "Order " + docNumber + " created",
                        new XElement(Ns + "header", new XElement(Ns + "doc_number", docNumber), new XElement(Ns + "currency", Currency)),
                        new XElement(Ns + "items", items));
                    Orders.Add(order);
                    return order;
            }
            return Result("9", "Operation " + call.Name.LocalName + " not served");
        }

        static string Num(decimal d) => d.ToString(CultureInfo.InvariantCulture);

        XElement Price(decimal rate, decimal qty) => new XElement(Ns + "WsPriceInfo", new XElement(Ns + "price_type", "NET"),
            new XElement(Ns + "rate", Num(rate)), new XElement(Ns + "unit", Currency), new XElement(Ns + "value", Num(rate * qty)));

        public void Dispose() => listener.Close();

        // mono B2bWs.exe [port]
        static void Main(string[] args)
        {
            var s = new Server(args.Length > 0 ? int.Parse(args[0]) : 8091);
            Console.WriteLine("B2B stand-in at " + s.Url);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
