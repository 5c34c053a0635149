namespace evrilix.ListLabel23.AdhocDesign.Utils
{
    using System.ComponentModel;
    using System.IO;

    /// <summary>
    /// Settings shared by all ad-hoc designer sessions.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class AdhocDesignerBaseConfiguration
    {
        /// <summary>
        /// The folder under which each session gets its own temp folder.
        /// </summary>
        public static string BaseTempDirectory { get; set; } = Path.Combine(Path.GetTempPath(), "AdhocDesigner");

        public static bool DebugMode { get; set; }
    }
}
