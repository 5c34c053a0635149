/*
 * Writes a two-page preview file from 60 generated rows and checks what PreviewFile does with it.
 * One test renders a single page to PNG; the other prints all pages when no printer is present.
 * Each test gets its own temp folder, created in the constructor and deleted with its contents in
 * Dispose.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using Xunit;

namespace ListLabelWpf
{
    using evrilix.ListLabel23;

    // FactorToPercentageConverter and ZoomValidationRule (024) are not tested: their WPF base types
    // (PresentationFramework) do not load under Mono.
    public class PreviewFileTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "llwpf_" + Guid.NewGuid().ToString("N"));
        public PreviewFileTests() => Directory.CreateDirectory(_dir);
        public void Dispose() => Directory.Delete(_dir, true);

        private string WritePreview()
        {
            var table = new DataTable("Scans");
            table.Columns.Add("Barcode");
            // The barcodes run from 4711-0 to 4711-59. They fill one full page and part of a
            // second, which the test expects as a count of 2.
            for (int i = 0; i < 60; i++) table.Rows.Add("4711-" + i);
            using var ll = new ListLabel();
            ll.SetDataBinding(table.DefaultView, "Scans");
            ll.AutoShowSelectFile = false;
            ll.AutoShowPrintOptions = false;
            string file = Path.Combine(_dir, "scans.ll");
            // ShowResult false writes the preview file without displaying it.
            ll.Export(new ExportConfiguration(LlExportTarget.Preview, file, Path.Combine(_dir, "scans.lst")) { ShowResult = false });
            return file;
        }

        [Fact]
        public void ConvertToPngDrawsTheRequestedPage()
        {
            string file = WritePreview(), png = Path.Combine(_dir, "p2.png");
            using (var preview = new PreviewFile(file, true))
            {
                Assert.Equal(2, preview.Count);
                preview.ConvertTo(png, 2);
            }
            // The preview file still exists after the PreviewFile using block has ended.
            Assert.True(File.Exists(file));
            using var bitmap = new Bitmap(png);
            // At 150 dpi the lines start at y 90; page 2 holds the last dozen rows, page 1 a full page.
            bool Ink(int top, int bottom) => Enumerable.Range(top, bottom - top).Any(y => Enumerable.Range(90, 160).Any(x => bitmap.GetPixel(x, y).R < 128));
            // Ink checks columns 90 to 249 of rows top to bottom-1 for any pixel whose red value
            // is below 128.
            Assert.True(Ink(90, 330));
            Assert.False(Ink(400, 1000));
        }

        [Fact]
        public void PrintWithoutPrinterWritesAllPagesIntoPrinterFolder()
        {
            // Print writes a printer_*.pdf into the folder named by this variable. Pointing it at
            // the test folder lets the job be found and removed with it.
            Environment.SetEnvironmentVariable("REPORTENGINE_PRINTER_FOLDER", _dir);
            using (var preview = new PreviewFile(WritePreview(), true))
                preview.Print();
            string job = File.ReadAllText(Directory.GetFiles(_dir, "printer_*.pdf").Single());
            Assert.Contains("4711-0", job);
            // Finding both the first and the last barcode in the job shows that both pages were
            // printed.
            Assert.Contains("4711-59", job);
        }
    }
}
