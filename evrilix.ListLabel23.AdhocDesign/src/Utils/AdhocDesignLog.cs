namespace evrilix.ListLabel23.AdhocDesign.Utils
{
    using System.ComponentModel;
    using evrilix.ListLabel23.AdhocDesign.SessionHandling;

    /// <summary>
    /// Picks the logger for a log entry: the session's own logger if it has one, else the default.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class AdhocDesignLog
    {
        public static ILlLogger DefaultLogger { get; set; } = LoggingHelper.LlCoreDebugOutputLogger;

        /// <param name="context">the session the entry is about, or <c>null</c>.</param>
        public static ILlLogger For(object context)
        {
            return (context as IAdhocDesignerSession)?.Options.Logger ?? DefaultLogger;
        }
    }
}
