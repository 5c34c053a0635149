/*
 * Converts ad-hoc projects into ListLabel project files and runs jobs on them. xUnit creates a new
 * instance for each test and calls Dispose afterwards. Each test therefore gets its own temp
 * folder and a file-based session built on Adhoc.Options(), and both are removed when it ends.
 * Convert writes a project through the session's job processor, and Export prints it to text with
 * a new ListLabel over a fresh copy of the test data. The tests check the exported text, preview
 * image headers, and cancellation either by timeout or from a progress handler.
 */
using System;
using System.IO;
using System.Text;
using evrilix.ListLabel23;
using evrilix.ListLabel23.AdhocDesign;
using evrilix.ListLabel23.AdhocDesign.Converter;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;
using evrilix.ListLabel23.AdhocDesign.Properties;
using evrilix.ListLabel23.AdhocDesign.SessionHandling;
using evrilix.ListLabel23.DataProviders;
using Xunit;

namespace AdhocDesign
{
    public class ConverterTests : IDisposable
    {
        /// <summary>
        /// The "N" format gives 32 hex digits without hyphens, so every test instance gets a
        /// separate folder name.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "adhoc_" + Guid.NewGuid().ToString("N"));
        private readonly AdhocDesignerSessionFileBased _session;

        public ConverterTests()
        {
            Directory.CreateDirectory(_dir);
            _session = new AdhocDesignerSessionFileBased(Path.Combine(_dir, "p.lst"), Adhoc.Options());
        }

        public void Dispose()
        {
            // The session is disposed first; then the folder is deleted recursively with
            // everything the test wrote.
            _session.Dispose();
            Directory.Delete(_dir, true);
        }

        private string Convert(AdhocProject project, ProjectConverterOutputOptions options = null)
        {
            string file = Path.Combine(_dir, "out.lst");
            // Combines the session's design provider and data schema with the output options,
            // using default options when none are passed.
            var context = new ProjectConverterContext(_session.Options.GetDesignProvider(), _session.GetDataSchema(), options ?? new ProjectConverterOutputOptions());
            // The target is always out.lst, so a second Convert in the same test overwrites the
            // first.
            _session.GetJobProcessor().ConvertAdhocProject(project, file, context);
            return file;
        }

        private static string Export(string project)
        {
            // The text export sits beside the project, for example out.lst becomes out.txt.
            string txt = Path.ChangeExtension(project, ".txt");
            using var ll = new evrilix.ListLabel23.ListLabel { DataSource = new AdoDataProvider(Adhoc.Data()) };
            ll.Export(new ExportConfiguration(LlExportTarget.Text, txt, project));
            return File.ReadAllText(txt);
        }

        [Fact]
        public void TableProjectIsConvertedAndExported()
        {
            string text = Export(Convert(Adhoc.Table()));
            Assert.Contains("Orders list", text);
            Assert.Contains("Scanner", text);
        }

        [Fact]
        public void TableWithoutAutoFiltersIsConvertedWithReportParametersAsSaveProjectDoes() =>
            Assert.Contains("Scanner", Export(Convert(Adhoc.Table(), new ProjectConverterOutputOptions { CreateReportParameters = true })));

        [Fact]
        public void ChartProjectIsConvertedAndExported()
        {
            var chart = new SimpleChartProject { Title = "Amounts", ChartDefinition = new FunnelChartDefinition { SourceTablePath = "Orders()",
                AxisX = new AxisDefinitionX { Content = "Orders.Item" }, AxisY = new AxisDefinitionY { Content = "Orders.Amount", AggregateFunction = ChartAggregateFunctions.Sum } } };
            string file = Convert(chart);
            // The converted file must contain the expression built from AxisY's Sum aggregate over
            // Orders.Amount.
            Assert.Contains("Sum(Orders.Amount)", File.ReadAllText(file));
            Assert.NotEmpty(Export(file));
        }
    
        [Theory]
        [InlineData(LlExportTarget.Png, "PNG")]
        [InlineData(LlExportTarget.Jpeg, "JFIF")]
        [InlineData(LlExportTarget.Svg, "<svg")]
        public void PreviewImageIsWritten(LlExportTarget target, string signature)
        {
            string image = Path.Combine(_dir, "preview.img");
            _session.GetJobProcessor().CreatePreviewImage(Convert(Adhoc.Table()), LlProject.List, image, new CreatePreviewImageOptions { FileFormat = target });
            // Only the first 16 bytes are decoded. "PNG" sits at offset 1 of a PNG header and
            // "JFIF" at offset 6 of a JPEG header, so both fall inside that range.
            Assert.Contains(signature, Encoding.ASCII.GetString(File.ReadAllBytes(image), 0, 16));
        }

        [Fact]
        public void TimedOutJobIsCanceled()
        {
            // A one-tick timeout (100 ns) runs out before the job can finish, so a timeout
            // cancellation is expected.
            var options = new CreatePreviewImageOptions { FileFormat = LlExportTarget.Png, Timeout = TimeSpan.FromTicks(1) };
            var ex = Assert.Throws<WrappedException>(() => _session.GetJobProcessor().CreatePreviewImage(Convert(Adhoc.Table()), LlProject.List, Path.Combine(_dir, "p.png"), options));
            Assert.Equal(Resources.Error_GeneralTimeout, Assert.IsType<AdhocJobCanceledException>(ex.InnerException).Message);
        }

        [Fact]
        public void JobCanceledWhileRowsPrintIsCanceled()
        {
            string project = Convert(Adhoc.Table()), image = Path.Combine(_dir, "canceled.png");
            // The variable is declared before the lambda so the handler can capture it. It is
            // assigned before any job runs, so the handler sees the processor.
            AdhocDesignJobProcessor processor = null;
            var options = new AdhocProcessorOptions { ConfigureListLabel = ll => ll.NotifyProgress += (s, e) =>
            {
                // Cancels only while rows are printing and progress is strictly between 0 and 100,
                // so the job stops part-way.
                if (e.EventType == NotifyProgressEventType.PrintProgress && e.Percentage > 0 && e.Percentage < 100) processor.CancelCurrentJob();
            } };
            processor = new AdhocDesignJobProcessor(new AdoDataProvider(Adhoc.Data()), options);
            var ex = Assert.Throws<WrappedException>(() => processor.CreatePreviewImage(project, LlProject.List, image, new CreatePreviewImageOptions { FileFormat = LlExportTarget.Png }));
            processor.Dispose();
            Assert.Equal(Resources.Error_CanceledByUser, Assert.IsType<AdhocJobCanceledException>(ex.InnerException).Message);
            // A canceled job must leave no image file behind.
            Assert.False(File.Exists(image));
        }

        [Fact]
        public void ColorSchemesAreListed()
        {
            var schemes = _session.GetJobProcessor().GetColorSchemes();
            // Item1 and Item3 must have the same length, so their entries pair up by index; Item1
            // must also include the "evrilix" scheme.
            Assert.Equal(schemes.Item1.Length, schemes.Item3.Length);
            Assert.Contains("evrilix", schemes.Item1);
        }
    }
}
