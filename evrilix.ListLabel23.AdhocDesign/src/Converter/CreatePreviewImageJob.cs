/*
 * Exports an existing List & Label project file to an image through the processor's shared
 * ListLabel instance. It holds that instance only during Execute so TryCancel, called from another
 * thread, can abort the running export.
 */
namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using System;
    using evrilix.ListLabel23.AdhocDesign.Properties;

    internal class CreatePreviewImageJob : ExportingJobBase
    {
        private readonly CreatePreviewImageOptions _options;
        private readonly LlProject _llProjectType;
        /// <summary>
        /// Non-null only while Execute runs; TryCancel and the print-options handler rely on it.
        /// </summary>
        private ListLabel _ll;

        public string LlProjectFile { get; private set; }

        public CreatePreviewImageJob(string llProjectFile, LlProject llProjectType, string outputFile, CreatePreviewImageOptions options)
        {
            LlProjectFile = llProjectFile;
            OutputFile = outputFile;
            _options = options;
            _llProjectType = llProjectType;
            Timeout = options.Timeout;
        }

        public override void Execute(ListLabel ll)
        {
            _ll = ll;
            ll.ExpressionError += ListLabel_ExpressionError;
            ll.DefinePrintOptions += Ll_DefinePrintOptions;
            try
            {
                ll.Core.LlSetPrinterInPrinterFile(_llProjectType, LlProjectFile, ProjectConverterUtils.DefaultPrinterName);
                var exportConfig = new ExportConfiguration(_options.FileFormat, OutputFile, LlProjectFile);
                exportConfig.ExportOptions.Add(LlExportOption.ExportOptionForcedDpi, "200");
                exportConfig.ProjectType = _llProjectType;
                ll.Export(exportConfig);
            }
            finally
            {
                // Handlers and _ll are cleared even when the export throws, so the shared instance
                // carries nothing into the next job and a later TryCancel does nothing.
                ll.ExpressionError -= ListLabel_ExpressionError;
                ll.DefinePrintOptions -= Ll_DefinePrintOptions;
                _ll = null;
            }
        }

        /// <summary>
        /// Raised during the export, while _ll is still set, and applies the color mono style
        /// option through it.
        /// </summary>
        private void Ll_DefinePrintOptions(object sender, EventArgs e)
        {
            _ll.Core.LlPrintSetOptionString(LlPrintOptionString.PrintOptionColorMonoStyleMode, "1");
        }

        public override void TryCancel()
        {
            if (_ll == null)
            {
                return;
            }

            _ll.Core.LlPrintAbort();
        }
    }
}
