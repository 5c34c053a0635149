/*
 * Bundles what a project conversion needs: the design provider, the database structure and the
 * output options, fixed at construction, plus settable caching and timeout values. The processor
 * copies Timeout into each conversion job when the job is created, where zero means no deadline.
 */
namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using System;
    using System.ComponentModel;
    using evrilix.ListLabel23.AdhocDesign.Designs;
    using evrilix.ListLabel23.AdhocDesign.ObjectModel;
    using evrilix.ListLabel23.DataProviders;

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class ProjectConverterContext
    {
        private readonly IAdhocDesignProvider _designProvider;
        private readonly DbStructure _dbStructure;
        private readonly ProjectConverterOutputOptions _options;

        public ProjectConverterContext(IAdhocDesignProvider designProvider, DbStructure dbStructure, ProjectConverterOutputOptions options)
        {
            _designProvider = designProvider;
            _dbStructure = dbStructure;
            _options = options;
        }

        public IAdhocDesignProvider DesignProvider => _designProvider;

        public DbStructure DbStructure => _dbStructure;

        public ProjectConverterOutputOptions OutputOptions => _options;

        public bool AllowCaching { get; set; }

        public TimeSpan Timeout { get; set; }
    }
}
