/*
 * Runs ListLabel end to end against real files. Data comes from DataTables, DataViews, DataSets,
 * object lists or define events. It is exported to PDF, text, Excel or preview files, printed to a
 * folder, or mailed, and the output is read back. Scans builds the two-row table most tests bind,
 * and Text reads binary output so plain strings can be searched in it. Design and Untick drive the
 * designer form from a timer while ll.Design runs. ExportOrders writes a layout by hand and
 * returns the exported lines. Each test instance works in its own temporary folder.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Xunit;

namespace ListLabel
{
    using evrilix.ListLabel23;
    using evrilix.ListLabel23.DataProviders;
    using evrilix.ListLabel23.Dom;

    public class ListLabelTests : IDisposable
    {
        /// <summary>
        /// The "N" format gives 32 hex digits, so each instance gets its own folder, which Dispose
        /// deletes with everything in it.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "lltest_" + Guid.NewGuid().ToString("N"));

        public ListLabelTests() => Directory.CreateDirectory(_dir);
        public void Dispose() => Directory.Delete(_dir, true);

        /// <summary>
        /// Two rows with a string column and an int column; several assertions rely on the row
        /// order 4711-A then 0815-B.
        /// </summary>
        private static DataTable Scans()
        {
            var table = new DataTable("Scans");
            table.Columns.Add("Barcode", typeof(string));
            table.Columns.Add("Menge", typeof(int));
            table.Rows.Add("4711-A", 3);
            table.Rows.Add("0815-B", 5);
            return table;
        }

        /// <summary>
        /// ISO-8859-1 maps every byte to exactly one character, so binary PDF content decodes
        /// without errors and the ASCII text inside it can be found with Contains.
        /// </summary>
        private static string Text(string file) => Encoding.GetEncoding("ISO-8859-1").GetString(File.ReadAllBytes(file));

        [Fact]
        public void BoundDataTableIsReadBackThroughGetDataProvider()
        {
            using var ll = new ListLabel();
            ll.SetDataBinding(Scans(), "Scans");
            // The rows come back through the data provider built from the bound table, in
            // insertion order.
            var rows = ll.GetDataProvider().GetTable("Scans").Rows.ToList();
            Assert.Equal(new[] { "4711-A", "0815-B" }, rows.Select(r => (string)r.Columns.First(c => c.ColumnName == "Barcode").Content));
        }

        [Fact]
        public void ExportWritesPdfWithRowsAndVariables()
        {
            using var ll = new ListLabel();
            // The table's DataView is bound here rather than the table itself; the tests use both
            // forms.
            ll.SetDataBinding(Scans().DefaultView, "Scans");
            ll.AutoShowSelectFile = false;
            ll.AutoShowPrintOptions = false;
            ll.AutoDestination = (LlPrintMode)4096;
            ll.Variables.Add("Referenz", "R-42");
            string pdf = Path.Combine(_dir, "out.pdf");
            ll.Export(new ExportConfiguration(LlExportTarget.Pdf, pdf, Path.Combine(_dir, "report.lst")) { ShowResult = false });
            string text = Text(pdf);
            Assert.StartsWith("%PDF-1.4", text);
            Assert.Contains("4711-A", text);
            Assert.Contains("0815-B", text);
            Assert.Contains("R-42", text);
        }

        [Fact]
        public void PrintWithoutPrinterWritesJobIntoPrinterFolder()
        {
            // Environment variables are process-wide, so this setting stays for later code in the
            // same process. The test then looks for the job in its own folder.
            Environment.SetEnvironmentVariable("REPORTENGINE_PRINTER_FOLDER", _dir);
            using var ll = new ListLabel();
            ll.SetDataBinding(Scans().DefaultView, "Scans");
            ll.AutoProjectFile = Path.Combine(_dir, "report.lst");
            ll.AutoProjectType = LlProject.List;
            ll.AutoShowSelectFile = false;
            ll.AutoDestination = LlPrintMode.Printer;
            ll.AutoShowPrintOptions = false;
            // No installed printer has this name, and the assertions expect the job as a PDF in
            // the folder instead.
            ll.Print("No Such Printer");
            // The job file name starts with the printer name and an underscore; Single fails if no
            // file or several files match.
            string job = Directory.GetFiles(_dir, "No Such Printer_*.pdf").Single();
            Assert.Contains("0815-B", Text(job));
        }

        [Fact]
        public void StreamPrintAfterFailedExportGoesToThePrinter()
        {
            Environment.SetEnvironmentVariable("REPORTENGINE_PRINTER_FOLDER", _dir);
            using var ll = new ListLabel();
            ll.SetDataBinding(Scans().DefaultView, "Scans");
            string foreign = Path.Combine(_dir, "foreign.lst");
            // The engine does not accept this content as a layout, so the export throws
            // LL_CfgBadFile_Exception.
            File.WriteAllText(foreign, "[Layout of another program]");
            Assert.Throws<LL_CfgBadFile_Exception>(() => ll.Export(new ExportConfiguration(LlExportTarget.Pdf, Path.Combine(_dir, "x.pdf"), foreign)));
            ll.AutoShowSelectFile = false;
            ll.AutoDestination = LlPrintMode.Printer;
            ll.AutoShowPrintOptions = false;
            // A layout passed as a stream, one key=value setting per line: a type, the title, the
            // source table and one column.
            using var layout = new MemoryStream(Encoding.ASCII.GetBytes("# ReportEngine layout\nType=2\nTitle=Scans\nTable=Scans\nColumns=Scans.Barcode\n"));
            ll.Print(LlProject.List, layout);
            // The failed export must leave no x.pdf behind; the only PDF is the printed job, whose
            // name holds an underscore.
            Assert.False(File.Exists(Path.Combine(_dir, "x.pdf")));
            Assert.Contains("0815-B", Text(Directory.GetFiles(_dir, "*_*.pdf").Single()));
        }

        [Fact]
        public void DesignWritesLayoutThatLimitsTheExport()
        {
            using var ll = new ListLabel();
            ll.SetDataBinding(Scans().DefaultView, "Scans");
            ll.AutoShowSelectFile = false;
            string layout = Path.Combine(_dir, "design.lst");
            Design(ll, layout, form =>
            {
                // Unticks the Menge column (list 1) and picks Scans in the form's single combo
                // box, so the layout should list Barcode alone.
                Untick(form, 1, "Scans.Menge");
                form.Controls.OfType<ComboBox>().Single().SelectedItem = "Scans";
            });
            // The designer writes the layout as plain lines, so the chosen columns can be checked
            // as a Columns= line.
            Assert.Contains("Columns=Scans.Barcode", File.ReadAllLines(layout));

            string txt = Path.Combine(_dir, "out.txt");
            ll.Export(new ExportConfiguration(LlExportTarget.Text, txt, layout));
            Assert.DoesNotContain("Menge", File.ReadAllText(txt));

            using var project = new ProjectList(ll);
            project.Open(layout, LlDomFileMode.Open, LlDomAccessMode.ReadOnly);
            // The title paragraph holds the layout's base name, design, as a quoted literal; the
            // choices made on the form here don't set a title.
            Assert.Equal("\"design\"", ((ObjectText)project.Objects[0]).Paragraphs[0].Contents);
            var grid = (SubItemTable)((ObjectReportContainer)project.Objects[1]).SubItems[0];
            Assert.Equal("Scans", grid.TableId);
            Assert.Equal("Scans.Barcode", ((TableFieldText)((TableLineData)grid.Lines.Data[0]).Fields[0]).Contents);
            // Exactly one field remains, so the unticked column was dropped rather than left
            // empty.
            Assert.Equal(1, ((TableLineData)grid.Lines.Data[0]).Fields.Count);
        }

        [Fact]
        public void DesignerLayoutSavedThroughTheDomPrintsTheSame()
        {
            using var ll = new ListLabel();
            ll.SetDataBinding(Scans(), "Scans");
            ll.AutoShowSelectFile = false;
            // Two variables are offered; the form unticks Datum, so only Lieferant is expected in
            // the export.
            ll.Variables.Add("Lieferant", "Hofmann KG");
            ll.Variables.Add("Datum", "2026-12-15");
            string layout = Path.Combine(_dir, "design.lst"), saved = Path.Combine(_dir, "saved.lst");
            Design(ll, layout, form =>
            {
                // The single TextBox on the designer form holds the title.
                form.Controls.OfType<TextBox>().Single().Text = "Wareneingang";
                Untick(form, 0, "Datum");
                Untick(form, 1, "Scans.Menge");
            });
            using (var project = new ProjectList(ll))
            {
                // Opened read-write and saved under a new name through the DOM, with no changes,
                // so both files should print alike.
                project.Open(layout, LlDomFileMode.Open, LlDomAccessMode.ReadWrite);
                project.Save(saved);
            }

            string designed = Path.Combine(_dir, "designed.txt"), resaved = Path.Combine(_dir, "resaved.txt");
            ll.Export(new ExportConfiguration(LlExportTarget.Text, designed, layout));
            ll.Export(new ExportConfiguration(LlExportTarget.Text, resaved, saved));
            Assert.Contains("Lieferant: Hofmann KG", File.ReadAllText(designed));
            // Line-by-line equality of the two exports shows the DOM round trip kept everything
            // the export uses.
            Assert.Equal(File.ReadAllLines(designed), File.ReadAllLines(resaved));
        }

        /// <summary>Runs the designer on the layout, making the choices on its form before OK.</summary>
        private static void Design(ListLabel ll, string layout, Action<Form> choose)
        {
            // A Windows Forms timer ticks on the UI thread, so its tick can only run while
            // ll.Design is processing messages for its form.
            using var timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                // Polls every 200 ms; until a form of this name is open, the tick returns and
                // waits for the next one.
                var form = Application.OpenForms["ReportEngineDesigner"];
                if (form == null) return;
                // Stopped before acting, so a later tick can't apply the choices or press OK a
                // second time.
                timer.Stop();
                choose(form);
                ((Button)form.AcceptButton).PerformClick();
            };
            timer.Start();
            // Starts the designer for a list project on this file; it returns once the automated
            // OK closes the form.
            ll.Design(LlProject.List, layout);
        }

        /// <summary>Unticks an item in the designer's variables (0) or columns (1) list.</summary>
        private static void Untick(Form form, int list, string item)
        {
            // Takes the form's single TableLayoutPanel, its child at position list, and the single
            // CheckedListBox inside; any other form structure makes Single throw.
            var box = form.Controls.OfType<TableLayoutPanel>().Single().Controls[list].Controls.OfType<CheckedListBox>().Single();
            // IndexOf gives -1 for a missing item, which SetItemChecked rejects with an exception,
            // so a misspelt item name fails the test.
            box.SetItemChecked(box.Items.IndexOf(item), false);
        }

        [Fact]
        public void ExportShowsItsResultOnlyWhenAsked()
        {
            // The desktop's opener stands in as a script that notes the file it is given.
            string bin = Directory.CreateDirectory(Path.Combine(_dir, "bin")).FullName, opened = Path.Combine(_dir, "opened.txt"), path = Environment.GetEnvironmentVariable("PATH");
            // The script appends each argument it receives as one line of opened.txt, so several
            // opens would show as several lines.
            File.WriteAllText(bin + "/xdg-open", "#!/bin/sh\necho \"$1\" >> " + opened + "\n");
            // The script needs the execute bit before the shell can run it; WaitForExit makes sure
            // chmod has finished first.
            System.Diagnostics.Process.Start("chmod", "+x " + bin + "/xdg-open").WaitForExit();
            // Putting bin first on PATH makes this script win over any other xdg-open, and finally
            // restores the old PATH.
            Environment.SetEnvironmentVariable("PATH", bin + ":" + path);
            try
            {
                using var ll = new ListLabel();
                ll.SetDataBinding(Scans(), "Scans");
                string hidden = Path.Combine(_dir, "hidden.txt"), shown = Path.Combine(_dir, "shown.txt");
                ll.Export(new ExportConfiguration(LlExportTarget.Text, hidden, string.Empty) { ShowResult = false });
                ll.Export(new ExportConfiguration(LlExportTarget.Text, shown, string.Empty) { ShowResult = true });
                // Opening may happen after Export returns, so the file is polled up to 100 times
                // at 100 ms, about ten seconds at most.
                for (int i = 0; i < 100 && !File.Exists(opened); i++) System.Threading.Thread.Sleep(100);
                // A single line holding the shown path proves that the export with ShowResult
                // false opened nothing.
                Assert.Equal(new[] { shown }, File.ReadAllLines(opened));
            }
            finally { Environment.SetEnvironmentVariable("PATH", path); }
        }

        [Fact]
        public void UnboundPrintTakesDataFromDefineEvents()
        {
            using var ll = new ListLabel();
            // Counts the records handed out; the lambda's closure keeps it across DefineFields
            // calls.
            int row = 0;
            ll.DefineVariables += (s, e) => ll.Variables.Add("Kunde", "Muster GmbH");
            ll.DefineFields += (s, e) =>
            {
                // In design mode a placeholder 0 is given and row stays unchanged; when printing,
                // each call numbers the next record 1, 2, 3.
                ll.Fields.Add("Pos", e.IsDesignMode ? "0" : (++row).ToString());
                // The third call sets IsLastRecord, so the export stops after rows 1, 2 and 3.
                e.IsLastRecord = row == 3;
            };
            string txt = Path.Combine(_dir, "unbound.txt");
            // No data is bound and the project file name is empty; all data comes from the two
            // events.
            ll.Export(new ExportConfiguration(LlExportTarget.Text, txt, string.Empty));
            var lines = File.ReadAllLines(txt);
            Assert.Contains("Kunde: Muster GmbH", lines);
            // The lines after the Pos header must be exactly 1, 2 and 3, so no extra or
            // design-mode record was printed.
            Assert.Equal(new[] { "1", "2", "3" }, lines.SkipWhile(l => l != "Pos").Skip(1).ToArray());
        }

        /// <summary>Exports a list of the root table's order number and the child table's article; the text lines below the title.</summary>
        private string[] ExportOrders(object data, string table)
        {
            using var ll = new ListLabel();
            ll.SetDataBinding(data, table);
            string layout = Path.Combine(_dir, "orders.lst"), txt = Path.Combine(_dir, "orders.txt");
            // The layout shows the root table's OrderNo and the Article of the child table, which
            // is reached by its name Items.
            File.WriteAllLines(layout, new[] { "# ReportEngine layout", "Type=2", "Title=Orders", "Table=" + table, "Columns=" + table + ".OrderNo;Items.Article" });
            ll.Export(new ExportConfiguration(LlExportTarget.Text, txt, layout));
            // The first two lines of the text output are dropped, leaving the header and the rows.
            return File.ReadAllLines(txt).Skip(2).ToArray();
        }

        /// <summary>
        /// Child rows are indented four spaces under their parent, and each group is preceded by
        /// its own Article header.
        /// </summary>
        private static readonly string[] OrdersWithItems = { "OrderNo", "1", "    Article", "    Scanner", "    Cable", "2", "    Article", "    Dock" };

        [Fact]
        public void RelatedRowsArePrintedBelowTheirParentRow()
        {
            var data = new DataSet();
            var orders = data.Tables.Add("Orders");
            orders.Columns.Add("OrderNo", typeof(int));
            var items = data.Tables.Add("Items");
            items.Columns.Add("OrderNo", typeof(int));
            items.Columns.Add("Article");
            orders.Rows.Add(1);
            orders.Rows.Add(2);
            // Dock is added first yet belongs to order 2, so the expected output requires grouping
            // by the relation, not by insertion order.
            items.Rows.Add(2, "Dock");
            items.Rows.Add(1, "Scanner");
            items.Rows.Add(1, "Cable");
            data.Relations.Add("Orders2Items", orders.Columns["OrderNo"], items.Columns["OrderNo"]);
            Assert.Equal(OrdersWithItems, ExportOrders(data, "Orders"));
        }

        private sealed class Item { public string Article { get; set; } }
        private sealed class Order { public int OrderNo { get; set; } public List<Item> Items { get; set; } }

        [Fact]
        public void ObjectCollectionsArePrintedAsChildRows()
        {
            var orders = new List<Order>
            {
                new Order { OrderNo = 1, Items = new List<Item> { new Item { Article = "Scanner" }, new Item { Article = "Cable" } } },
                new Order { OrderNo = 2, Items = new List<Item> { new Item { Article = "Dock" } } }
            };
            // The table is named after the element type, Order, and the List<Item> property Items
            // serves as the child table, giving the same lines as the DataSet.
            Assert.Equal(OrdersWithItems, ExportOrders(orders, "Order"));
        }

        [Fact]
        public void EvaluateExpressionUsesVariables()
        {
            using var ll = new ListLabel();
            ll.Variables.Add("Menge", 3);
            // Menge is 3, so 3 * 2 + 1 gives 7, returned as a double.
            Assert.Equal(7.0, ll.EvaluateExpression("Menge * 2 + 1", false));
            // An incomplete expression raises LL_Expression_Exception instead of returning a
            // value.
            Assert.Throws<LL_Expression_Exception>(() => ll.EvaluateExpression("Menge *", false));
        }

        [Fact]
        public void PreviewControlShowsExportedPreviewPages()
        {
            using var ll = new ListLabel();
            ll.SetDataBinding(Scans(), "Scans");
            string preview = Path.Combine(_dir, "scans.ll");
            ll.Export(new ExportConfiguration(LlExportTarget.Preview, preview, Path.Combine(_dir, "report.lst")) { ShowResult = false });
            using var form = new Form { Width = 400, Height = 500 };
            using var control = new ListLabelPreviewControl { Dock = DockStyle.Fill };
            form.Controls.Add(control);
            form.Show();
            control.FileName = preview;
            // The two data rows give a single page in the loaded preview file.
            Assert.Equal(1, control.PageCount);
            Assert.Equal(preview, control.FileName);
            using var shot = new System.Drawing.Bitmap(control.Width, control.Height);
            control.DrawToBitmap(shot, new System.Drawing.Rectangle(0, 0, shot.Width, shot.Height));
            // The rendered control must be white at pixel (2, 2).
            Assert.Equal(System.Drawing.Color.White.ToArgb(), shot.GetPixel(2, 2).ToArgb());
        }

        [Fact]
        public void PreviewControlWithIncrementalPreviewGetsThePrintedPages()
        {
            using var form = new Form { Width = 400, Height = 500 };
            using var control = new ListLabelPreviewControl { Dock = DockStyle.Fill };
            form.Controls.Add(control);
            form.Show();
            // PreviewControl together with AutoDestination PreviewControl sends the printed pages
            // to this control.
            using var ll = new ListLabel { PreviewControl = control };
            ll.SetDataBinding(Scans(), "Scans");
            ll.AutoProjectFile = Path.Combine(_dir, "report.lst");
            ll.AutoProjectType = LlProject.List;
            ll.AutoShowSelectFile = false;
            ll.AutoShowPrintOptions = false;
            ll.AutoDestination = LlPrintMode.PreviewControl;
            ll.Print();
            Assert.Equal(1, control.PageCount);
        }

        [Fact]
        public void ExcelExportWritesWorkbookWithHeaderAndRows()
        {
            using var ll = new ListLabel();
            ll.SetDataBinding(Scans(), "Scans");
            string xlsx = Path.Combine(_dir, "scans.xlsx");
            ll.Export(new ExportConfiguration(LlExportTarget.Xlsx, xlsx, Path.Combine(_dir, "report.lst")) { ShowResult = false });
            using var workbook = new ClosedXML.Excel.XLWorkbook(xlsx);
            var sheet = workbook.Worksheets.Single();
            // Row 1 holds the column names; row 3 is the second data row, 0815-B with Menge 5.
            Assert.Equal(new[] { "Barcode", "Menge" }, sheet.Row(1).Cells(1, 2).Select(c => c.GetString()));
            Assert.Equal(new[] { "0815-B", "5" }, sheet.Row(3).Cells(1, 2).Select(c => c.GetString()));
        }

        [Fact]
        public void EngineStringsNameColourSchemesParameterTypesAndMissingData()
        {
            using var ll = new ListLabel();
            // Item2 of the returned pair is the list of colour scheme names.
            var names = evrilix.ListLabel23.AdhocDesign.Designs.DesignHelper.GetLlColorSchemes(ll.Core).Item2;
            Assert.Equal("Under Water", names[1]);
            Assert.DoesNotContain(string.Empty, names);
            var function = new DesignerFunction { FunctionName = "Text", ResultType = LlParamType.String };
            ((evrilix.ListLabel23.DesignerExtensions.IDesignerFunction)function).GetDescr(out string description);
            Assert.Contains("\t{String}\t", description);
            // An empty DataSet with an empty member leaves nothing to print, so the export raises
            // LL_NoData_Exception, whose message mentions the missing table.
            ll.SetDataBinding(new DataSet(), string.Empty);
            var error = Assert.Throws<LL_NoData_Exception>(() => ll.Export(new ExportConfiguration(LlExportTarget.Pdf, Path.Combine(_dir, "x.pdf"), Path.Combine(_dir, "x.lst"))));
            Assert.Contains("no table", error.Message);
        }

        [Fact]
        public void MailJobSendsExportedFileOverSmtp()
        {
            string txt = Path.Combine(_dir, "scans.txt");
            File.WriteAllText(txt, "4711-A");
            // SmtpSink listens on port 2525, which the mail options point to on the loopback
            // address.
            using var sink = new TestSupport.SmtpSink(2525);
            using var mail = new MailJob { From = "lager@example.org", To = "chef@example.org", Subject = "Scan-Export", Body = "Anbei." };
            mail.AdditionalOptions["SMTP.ServerAddress"] = "127.0.0.1";
            mail.AdditionalOptions["SMTP.ServerPort"] = "2525";
            mail.AttachmentList.Add(txt);
            mail.Send();
            // WaitFor(1) must report an arrived message before Messages[0] is read.
            Assert.True(sink.WaitFor(1));
            Assert.Contains("Subject: Scan-Export", sink.Messages[0]);
            // The attachment's file name must appear in the raw message.
            Assert.Contains("scans.txt", sink.Messages[0]);
        }

        [Fact]
        public void ExpressionCallsDesignerFunction()
        {
            using var ll = new ListLabel();
            var function = new DesignerFunction { FunctionName = "Doppelt", ResultType = LlParamType.Double };
            // The handler doubles the first parameter, matching the Double result type.
            function.EvaluateFunction += (s, e) => e.ResultValue = Convert.ToDouble(e.Parameter1) * 2;
            ll.DesignerFunctions.Add(function);
            // Doppelt(3) gives 6, plus 2 gives 8.0.
            Assert.Equal(8.0, ll.EvaluateExpression("Doppelt(3) + 2", false));
        }

        [Fact]
        public void EngineErrorCodeBecomesMappedException()
        {
            using var ll = new ListLabel();
            ll.SetDataBinding(Scans(), "Scans");
            string layout = Path.Combine(_dir, "foreign.lst");
            File.WriteAllText(layout, "[Layout of another program]");
            Assert.Throws<LL_CfgBadFile_Exception>(() => ll.Export(new ExportConfiguration(LlExportTarget.Pdf, Path.Combine(_dir, "x.pdf"), layout)));
        }
    }
}
