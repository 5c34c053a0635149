namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.ComponentModel;

    /// <summary>
    /// A filter for a date/time data field.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class DateTimeFilterDefinition : AutoFilterDefinition
    {
        /// <summary>
        /// Gets or sets a value indicating whether grouping-based filters should be enabled for this filter.
        /// </summary>
        /// <value>
        /// true if [enable filter by groupings]; otherwise, false.
        /// </value>
        public bool EnableFilterByGroupings { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to filter by month.
        /// </summary>
        /// <value>
        ///   <c>true</c> if filter by month; otherwise, <c>false</c>.
        /// </value>
        public bool FilterByMonth { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to filter by quarter.
        /// </summary>
        /// <value>
        ///   <c>true</c> if filter by quarter; otherwise, <c>false</c>.
        /// </value>
        public bool FilterByQuarter { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to filter by year.
        /// </summary>
        /// <value>
        ///   <c>true</c> if filter by year; otherwise, <c>false</c>.
        /// </value>
        public bool FilterByYear { get; set; }
    }
}
