namespace evrilix.ListLabel23.AdhocDesign.Utils
{
    using System.ComponentModel;
    using System.IO;
    using System.Text;

    /// <summary>
    /// Joins an ad-hoc project (its type and JSON) to a classic project file and reads it back. The
    /// ad-hoc part is appended as a comment, so the classic project stays readable by the engine.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class ProjectMergeUtil
    {
        private const string Start = "<!--AdhocProject:", End = "\r\n-->";

        public static void ExtendClassicProjectWithAdhocProject(TextWriter writer, string projectType, string projectJson)
        {
            // "--" may not stand in a comment; outside JSON strings it never occurs, inside one
            // the escaped form reads back as the same text.
            writer.Write("\r\n" + Start + projectType + "\r\n" + projectJson.Replace("--", "-\\u002d") + End + "\r\n");
        }

        /// <returns>the ad-hoc part or <c>null</c> if the project holds none.</returns>
        public static AdhocProjectFileInfo ExtractAdhocProjectDataFromClassicProject(Stream stream, Encoding encoding)
        {
            string text;
            using (var reader = new StreamReader(stream, encoding, true, 4096, true))
            {
                text = reader.ReadToEnd();
            }

            int start = text.LastIndexOf(Start), typeEnd = start < 0 ? -1 : text.IndexOf("\r\n", start);
            int end = typeEnd < 0 ? -1 : text.IndexOf(End, typeEnd);
            if (end < 0)
            {
                return null;
            }

            return new AdhocProjectFileInfo
            {
                ProjectType = text.Substring(start + Start.Length, typeEnd - start - Start.Length),
                ProjectContent = text.Substring(typeEnd + 2, end - typeEnd - 2).Replace("-\\u002d", "--")
            };
        }
    }

    /// <summary>
    /// The ad-hoc part of a classic project file.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class AdhocProjectFileInfo
    {
        public string ProjectType { get; set; }

        public string ProjectContent { get; set; }
    }
}
