namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// Serializable project instance for the ad-hoc designer.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public abstract class AdhocProject
    {
        /// <summary>
        /// The initial project schema version (did not exist in the project definition before).
        /// </summary>
        public const int PROJECT_SCHEMA_VERSION = 1;

        /// <summary>
        /// The project type for tables.
        /// </summary>
        public const string PROJECTTYPE_SIMPLETABLE = "SimpleTable";

        /// <summary>
        /// The project type for charts.
        /// </summary>
        public const string PROJECTTYPE_SIMPLECHART = "SimpleChart";

        /// <summary>
        /// Gets the project type code.
        /// </summary>
        /// <value>
        /// The project type code (don't confuse with the <see cref="LlProject"/>-based project type).
        /// </value>
        public abstract string ProjectTypeCode { get;  }

        /// <summary>
        /// Gets or sets the title of this project.
        /// </summary>
        /// <value>
        /// The title of this project.
        /// </value>
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets the project layout.
        /// </summary>
        /// <value>
        /// the project layout.
        /// </value>
        public ProjectLayout Layout { get; set; }

        /// <summary>
        /// Gets or sets the identifiers that were used when the project was last saved.
        /// </summary>
        /// <value>
        /// The list of used identifiers.
        /// </value>
        public IUsedIdentifierList UsedIdentifiersFromLastSave { get; set; }
       
        /// <summary>
        /// Initializes a new instance of the <see cref="AdhocProject"/> class.
        /// </summary>
        public AdhocProject()
        {
            // An empty title, not null, is the default, so title users need no null check.
            this.Title = String.Empty;
        }

        /// <summary>
        /// Extracts the referenced identifiers.
        /// </summary>
        public IUsedIdentifierList ExtractUsedIdentifiers()
        {
            // Each derived project fills the shared list through the protected overload.
            var result = new UsedIdentifierList();
            this.ExtractUsedIdentifiers(result);

            return result;
        }

        /// <summary>
        /// Extracts the referenced identifiers.
        /// </summary>
        /// <param name="result">the resulting list of used identifiers.</param>
        protected abstract void ExtractUsedIdentifiers(IUsedIdentifierList result);
    }
}
