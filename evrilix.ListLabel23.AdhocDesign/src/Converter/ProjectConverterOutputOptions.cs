/*
 * Holds two conversion output flags and derives an identifier from them.
 */
namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using System;
    using System.ComponentModel;

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class ProjectConverterOutputOptions
    {
        public bool CreateReportParameters { get; set; }

        public bool UseConstValueForTotalPages { get; set; }

        public int CalculateIdentifier()
        {
            // The result depends only on the two flags, so equal settings give equal identifiers;
            // Math.Abs keeps it non-negative.
            return Math.Abs((unchecked((int)2166136261 * 23) + CreateReportParameters.GetHashCode()) * 23 + UseConstValueForTotalPages.GetHashCode());
        }
    }
}
