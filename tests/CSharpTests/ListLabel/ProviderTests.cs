/*
 * Checks the data providers against small inputs: CSV and XML parsed in memory, an in-memory
 * SQLite command bound to ListLabel, JSON served locally as REST and CouchDB endpoints, and Excel
 * boolean cells built through reflection. Cell reads the named column of a table's first row.
 * Serve runs a small HTTP server on a free loopback port that answers each path with a fixed JSON
 * body. Each HTTP test disposes the listener at the end, which ends the serving loop.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Xunit;

namespace ListLabel
{
    using evrilix.ListLabel23.DataProviders;

    public class ProviderTests
    {
        /// <summary>
        /// First throws if the table has no rows or no column of that name, so a missing value
        /// fails the test.
        /// </summary>
        private static object Cell(IDataProvider provider, string table, string column) =>
            provider.GetTable(table).Rows.First().Columns.First(c => c.ColumnName == column).Content;

        /// <summary>Serves fixed JSON bodies by path on a free loopback port, with an optional Content-Disposition header; returns the base URL.</summary>
        private static string Serve(Dictionary<string, string> bodies, out HttpListener listener, string disposition = null)
        {
            // Binding to port 0 lets the operating system pick a free port; the probe is stopped
            // at once so HttpListener can take that port.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var http = listener = new HttpListener();
            // HttpListener prefixes must end with a slash; this one prefix accepts every path on
            // the host and port.
            http.Prefixes.Add("http://127.0.0.1:" + port + "/");
            http.Start();
            // A background thread, so the loop never keeps the test process alive.
            new Thread(() =>
            {
                while (http.IsListening)
                {
                    try
                    {
                        var context = http.GetContext();
                        // The body is chosen by the request's path alone; the query string plays
                        // no part in the lookup.
                        byte[] body = Encoding.UTF8.GetBytes(bodies[context.Request.Url.AbsolutePath]);
                        if (disposition != null)
                            context.Response.AddHeader("Content-Disposition", disposition);
                        context.Response.OutputStream.Write(body, 0, body.Length);
                        context.Response.Close();
                    }
                    catch (HttpListenerException) { }
                    catch (ObjectDisposedException) { }
                }
            }) { IsBackground = true }.Start();
            return "127.0.0.1:" + port;
        }

        [Fact]
        public void CsvProviderReadsQuotedValuesUnderHeaderNames()
        {
            // The quoted field keeps its semicolon, and its doubled quotes become single ones,
            // giving a;b "c".
            var csv = new MemoryStream(Encoding.UTF8.GetBytes("Barcode;Text\r\n4711-A;\"a;b \"\"c\"\"\"\r\n"));
            IDataProvider provider = new CsvDataProvider(csv, true, "Scans", ';', 0, true) { ContentEncoding = Encoding.UTF8 };
            Assert.Equal("a;b \"c\"", Cell(provider, "Scans", "Text"));
            // The header line names the columns and is not counted as a row, leaving one.
            Assert.Equal(1, provider.GetTable("Scans").Count);
        }

        [Fact]
        public void BoundSqliteCommandIsExportedThroughCommandProvider()
        {
            string txt = Path.Combine(Path.GetTempPath(), "llsqlite_" + Guid.NewGuid().ToString("N") + ".txt");
            // An in-memory SQLite database lasts only while its connection is open, so the
            // connection stays open through the export.
            using var connection = new Microsoft.Data.Sqlite.SqliteConnection("Data Source=:memory:");
            connection.Open();
            var command = connection.CreateCommand();
            command.CommandText = "CREATE TABLE Scans(Barcode TEXT); INSERT INTO Scans VALUES ('4711-A');";
            command.ExecuteNonQuery();
            // The same command object is reused: after creating and filling the table, its text
            // becomes the SELECT that ListLabel reads.
            command.CommandText = "SELECT Barcode FROM Scans";
            using var ll = new evrilix.ListLabel23.ListLabel();
            ll.DataMember = "Scans";
            ll.DataSource = command;
            ll.Export(new evrilix.ListLabel23.ExportConfiguration(evrilix.ListLabel23.LlExportTarget.Text, txt, string.Empty));
            Assert.Contains("4711-A", File.ReadAllLines(txt));
            File.Delete(txt);
        }

        [Fact]
        public void XmlProviderReadsRepeatedElementsAsTableWithFlattenedChildren()
        {
            var xml = new System.Xml.XmlDocument();
            // The two Scan elements make two rows; the second has only its attribute and no child
            // elements.
            xml.LoadXml("<Lager><Scan Barcode='4711-A'><Menge>3</Menge><Pos><Nr>1</Nr></Pos></Scan><Scan Barcode='0815-B'/></Lager>");
            IDataProvider provider = new XmlDataProvider(xml) { FlattenStructure = true, FlattenNodesWithNoAttributes = true };
            Assert.Equal("4711-A", Cell(provider, "Scan", "Barcode"));
            // Numeric element text comes back as a long.
            Assert.Equal(3L, Cell(provider, "Scan", "Menge"));
            // The nested Pos/Nr element becomes the flattened column Pos.Nr.
            Assert.Equal(1L, Cell(provider, "Scan", "Pos.Nr"));
            Assert.Equal(2, provider.GetTable("Scan").Count);
        }

        [Fact]
        public void RestProviderReadsJsonTablesFromServer()
        {
            // Non-array members go into table Root as flattened columns such as Lager.Ort, while
            // the Scans array becomes its own table.
            string server = Serve(new Dictionary<string, string> { ["/scans"] = "{\"Lager\":{\"Ort\":\"Halle 2\"},\"Scans\":[{\"Barcode\":\"4711-A\",\"Menge\":3}]}" }, out var listener);
            using (listener)
            {
                IDataProvider provider = new RestDataProvider("http://" + server + "/scans");
                Assert.Equal("Halle 2", Cell(provider, "Root", "Lager.Ort"));
                Assert.Equal("4711-A", Cell(provider, "Scans", "Barcode"));
                // JSON numbers come back as double, so 3 reads as 3.0.
                Assert.Equal(3.0, Cell(provider, "Scans", "Menge"));
            }
        }

        [Fact]
        public void RestProviderReadsResponseWithContentDispositionWithoutFileName()
        {
            // "inline" sends a Content-Disposition without a file name, and the response must
            // still be read.
            string server = Serve(new Dictionary<string, string> { ["/scans"] = "{\"Scans\":[{\"Barcode\":\"4711-A\"}]}" }, out var listener, "inline");
            using (listener)
                Assert.Equal("4711-A", Cell(new RestDataProvider("http://" + server + "/scans"), "Scans", "Barcode"));
        }

        [Fact]
        public void CouchDbProviderReadsViewRows()
        {
            // The provider has to list _all_docs, find the design document defining view alle,
            // then fetch that view under the design document's path.
            string server = Serve(new Dictionary<string, string>
            {
                ["/lager/_all_docs"] = "{\"rows\":[{\"doc\":{\"_id\":\"_design/scans\",\"_rev\":\"1-a\",\"views\":{\"alle\":{}}}}]}",
                ["/lager/_design/scans/_view/alle"] = "{\"total_rows\":1,\"offset\":0,\"rows\":[{\"id\":\"s1\",\"key\":\"s1\",\"value\":{\"Barcode\":\"0815-B\"}}]}"
            }, out var listener);
            using (listener)
            {
                // Host and port are passed separately, split from the host:port string Serve
                // returns.
                IDataProvider provider = new CouchDbDataProvider(server.Split(':')[0], "lager", "alle", server.Split(':')[1]);
                // View rows form table rows, with the value object flattened to value.Barcode.
                Assert.Equal("0815-B", Cell(provider, "rows", "value.Barcode"));
                // The view's total_rows goes to table alle, where it reads as the double 1.0.
                Assert.Equal(1.0, Cell(provider, "alle", "total_rows"));
            }
        }

        [Fact]
        public void CouchDbProviderSkipsDesignDocsWithoutViewsAndKeepsPortOfUrl()
        {
            string server = Serve(new Dictionary<string, string>
            {
                ["/lager/_all_docs"] = "{\"rows\":[{\"doc\":{\"_id\":\"_design/auth\",\"_rev\":\"1-b\",\"validate_doc_update\":\"function(n){}\"}},"
                    + "{\"doc\":{\"_id\":\"_design/scans\",\"_rev\":\"1-a\",\"views\":{\"alle\":{}}}}]}",
                ["/lager/_design/scans/_view/alle"] = "{\"total_rows\":1,\"offset\":0,\"rows\":[{\"id\":\"s1\",\"key\":\"s1\",\"value\":{\"Barcode\":\"0815-B\"}}]}"
            }, out var listener);
            using (listener)
            {
                // Here the host argument is a full URL that carries the port, and the stub answers
                // only on that port.
                IDataProvider provider = new CouchDbDataProvider("http://" + server, "lager", "alle", server.Split(':')[1]);
                Assert.Equal("0815-B", Cell(provider, "rows", "value.Barcode"));
            }
        }

        [Fact]
        public void XlsBooleanCellsGiveTheirValue()
        {
            var assembly = typeof(XlsDataProvider).Assembly;
            // The column type and its two enums are fetched by name from the provider's assembly.
            Type column = assembly.GetType("evrilix.ListLabel23.DataProviders.XlsTableColumn");
            object boolean = Enum.ToObject(assembly.GetType("evrilix.ListLabel23.DataProviders.CellType"), 3);
            object general = Enum.ToObject(assembly.GetType("evrilix.ListLabel23.DataProviders.NumFormat"), 0);
            // One column per text, all named Aktiv with the same cell type and format; only the
            // text differs.
            var contents = new[] { "1", "TRUE", "0", "FALSE" }.Select(text => ((ITableColumn)Activator.CreateInstance(column,
                System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic,
                null, new object[] { "Aktiv", boolean, text, general }, null)).Content);
            // "1" and "TRUE" read as true, "0" and "FALSE" as false.
            Assert.Equal(new object[] { true, true, false, false }, contents.ToArray());
        }
    }
}
