/*
 * Holds preview export settings: an output format that defaults to JPEG, and a timeout where zero
 * means no limit.
 */
namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using System;
    using System.ComponentModel;

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class CreatePreviewImageOptions
    {
        public LlExportTarget FileFormat { get; set; } = LlExportTarget.Jpeg;

        public TimeSpan Timeout { get; set; }
    }
}
