using System;

namespace evrilix.ListLabel23.Web
{
    /// <summary>
    /// Provides data for the OnListLabelRequest event that can be fired by the Html5ViewerControl.
    /// </summary>
    public class ListLabelRequestEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the ListLabelRequestEventArgs class with the specified client id (session), custom data and logger.
        /// </summary>
        /// <param name="reportName">The name of the report passed to the Html5ViewerControl.</param>
        /// <param name="clientId">The id of the current client session.</param>
        /// <param name="customData">Any custom data.</param>
        /// <param name="logger">The logger used to output warning/errors. This is the global Html5ViewerControl logger instance or <see cref="LoggingHelper.LlCoreDebugOutputLogger"/> if no custom logger has been set.</param>
        /// <param name="init">Specifies whether the List &amp; Label instance is being initialized.</param>
        public ListLabelRequestEventArgs(string reportName, string clientId, object customData, ILlLogger logger, bool init = false)
        {
            ReportName = reportName;
            ClientId = clientId;
            CustomData = customData;
            Initializing = init;
            // The default debug output logger is not passed on, so Logger stays null unless a
            // custom logger was configured.
            if (logger != LoggingHelper.LlCoreDebugOutputLogger)
            {
                Logger = logger;
            }
        }

        /// <summary>
        /// Gets or sets the List &amp; Label object that shall be used (created) for the current HTML5 viewer session.
        /// </summary>
        public ListLabel NewInstance { get; set; }

        /// <summary>
        /// Specifies the directory where export files shall be created.
        /// </summary>
        public string ExportPath { get; set; }

        /// <summary>
        /// Gets custom data.
        /// </summary>
        public object CustomData { get; private set; }

        /// <summary>
        /// Gets the name of the report passed to the Html5ViewerControl.
        /// </summary>
        public string ReportName { get; private set; }
        /// <summary>
        /// Gets the id of the current client session.
        /// </summary>
        public string ClientId { get; private set; }

        /// <summary>
        /// Gets whether List &amp; Label is being initialized.
        /// </summary>
        public bool Initializing { get; private set; }

        /// <summary>
        /// Gets the logger used to output warning/errors. This is the global Html5ViewerControl logger instance or <see cref="LoggingHelper.LlCoreDebugOutputLogger"/> if no custom logger has been set.
        /// </summary>
        public ILlLogger Logger { get; private set; }
    }
}
