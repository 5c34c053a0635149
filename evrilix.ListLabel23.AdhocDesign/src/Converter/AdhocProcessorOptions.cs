namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using System;
    using System.ComponentModel;
    using System.Globalization;

    /// <summary>
    /// Defines the options for the <see cref="AdhocDesignJobProcessor"/>.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class AdhocProcessorOptions
    {
        /// <summary>
        /// Gets or sets the license string.
        /// </summary>
        /// <value>The license string.</value>
        public string LicenseInfo { get; set; }

        /// <summary>
        /// Passing LlCoreDebugOutputLogger makes the worker create ListLabel without a logger.
        /// </summary>
        public ILlLogger Logger { get; set; }

        /// <summary>
        /// Called once on the worker's ListLabel instance, before any job runs.
        /// </summary>
        public Action<ListLabel> ConfigureListLabel { get; set; }

        /// <summary>
        /// When set, it replaces both the culture and the UI culture of the worker thread.
        /// </summary>
        public CultureInfo Language { get; set; }
    }
}
