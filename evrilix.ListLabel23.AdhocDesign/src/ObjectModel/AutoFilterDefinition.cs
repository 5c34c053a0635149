namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.ComponentModel;
    using System.ComponentModel.DataAnnotations;

    /// <summary>
    /// Base class for an automatically generated filter description.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public abstract class AutoFilterDefinition : IContainsUsedIdentifiers
    {
        /// <summary>
        /// Gets or sets the caption of the filter.
        /// </summary>
        /// <value>
        /// The caption of the filter.
        /// </value>
        public string Caption { get; set; }

        /// <summary>
        /// Gets or sets the table for which this filter should be applied.
        /// </summary>
        /// <value>
        /// The table to which this filter applies.
        /// </value>
        public string Table { get; set; }

        /// <summary>
        /// Gets or sets the column from the <see cref="Table" />
        /// </summary>
        /// <value>
        /// The column from the <see cref="Table" />.
        /// </value>
        public string Column { get; set; }

        /// <summary>
        /// Gets or sets the type of the input.
        /// </summary>
        /// <value>
        /// The type of the input.
        /// </value>
        [EnumDataType(typeof(FilterInputTypes))]
        public FilterInputTypes InputType { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether allow NULL values to be specified.
        /// </summary>
        /// <value>
        /// true if NULL should be allowed.
        /// </value>
        public bool AllowNullValue { get; set; }

        /// <summary>
        /// Extracts the referenced identifiers.
        /// </summary>
        /// <param name="result">the list of identifiers to fill.</param>
        public void ExtractUsedIdentifiers(IUsedIdentifierList result)
        {
            // Table and column are passed as set; a filter without them passes nulls on.
            result.DefineUsedIdentifier(this.Table, this.Column);
        }
    }
}
