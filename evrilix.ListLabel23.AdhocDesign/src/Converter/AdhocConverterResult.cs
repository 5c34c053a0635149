/*
 * Carries a conversion's outcome back to callers: whether report parameters were created, a flag
 * only code inside the assembly can set.
 */
namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using System.ComponentModel;

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class AdhocConverterResult
    {
        public bool HasCreatedReportParameters { get; internal set; }
    }
}
