namespace evrilix.ListLabel23.AdhocDesign.SessionHandling
{
    using System;
    using System.IO;
    using System.Text;

    using evrilix.ListLabel23.AdhocDesign.Utils;

    /// <summary>
    /// A <see cref="AdhocDesignerSessionBase"/>, which works on a classic .ll project file (LL23+).
    /// </summary>
    public class AdhocDesignerSessionFileBased : AdhocDesignerSessionBase
    {
        /// <summary>
        /// The path is kept even when the file does not exist yet, so the first save creates it.
        /// </summary>
        private readonly string _projectFile;
        private readonly string _projectType;
        private string _cachedProjectContent;

        internal AdhocDesignerSessionFileBased(
            string projectFile,
            AdhocDesignerSessionOptionsBase options)
            : base(options)
        {
            if (string.IsNullOrEmpty(projectFile))
            {
                throw new ArgumentNullException("projectFile");
            }

            // A missing file is not an error: the session starts with the default project type and
            // LoadProject returns null, which makes the base class build a new project.
            if (!File.Exists(projectFile)) // will create a new instance
            {
                // initialize new project instance anyway
                _projectType = options.DefaultProjectType.ToString();
            }
            else
            {
                using (var f = File.OpenRead(projectFile))
                {
                    // Fails with an exception when the file holds no ad-hoc data, so a classic
                    // project cannot be opened here by mistake.
                    var adHocPrjFileInfo = ProjectMergeUtil.ExtractAdhocProjectDataFromClassicProject(f, Encoding.Unicode);
                    if (adHocPrjFileInfo == null)
                    {
                        throw new ListLabelException("The specified file does not contain an Ad-hoc Designer project.");
                    }

                    _projectType = adHocPrjFileInfo.ProjectType;
                    // The content read while checking the type is kept so the first LoadProject
                    // does not parse the file again.
                    _cachedProjectContent = adHocPrjFileInfo.ProjectContent;
                }
            }

            _projectFile = projectFile;
        }

        /// <summary>
        /// Saves the current project as a serialized <see cref="AdhocProject"/> to a classic .ll project file in Unicode encoding.
        /// </summary>
        /// <param name="combinedProject">the combined project which should be saved.</param>
        /// <param name="context">the save context.</param>
        /// <exception cref="AdhocProjectSaveException">if the project could not be saved.</exception>
        public override void SaveProject(string combinedProject, SaveProjectContext context)
        {
            // File.Create truncates an existing file, so if the new content is shorter than the old
            // file, no bytes of the old content stay after the end.
            using (var f = File.Create(_projectFile))
            {
                var resultBytes = Encoding.Unicode.GetBytes(combinedProject);
                // The UTF-16 byte order mark is written first so that readers using
                // Encoding.Unicode detect the encoding.
                var unicodeBOM = Encoding.Unicode.GetPreamble();
                f.Write(unicodeBOM, 0, unicodeBOM.Length);
                f.Write(resultBytes, 0, resultBytes.Length);
            }
        }

        /// <inheritdoc/>
        protected override string GetProjectType()
        {
            return _projectType;
        }

        /// <inheritdoc/>
        protected override string LoadProject()
        {
            // The cached content is handed out once and then cleared; later calls read the file
            // again so they see saved changes.
            if (_cachedProjectContent != null)
            {
                var c = _cachedProjectContent;
                _cachedProjectContent = null;
                return c;
            }

            if (!File.Exists(_projectFile))
            {
                return null;
            }

            using (var f = File.OpenRead(_projectFile))
            {
                // A zero-length file counts as "no project" instead of being parsed.
                if (f.Length > 0)
                {
                    var adHocPrjFileInfo = ProjectMergeUtil.ExtractAdhocProjectDataFromClassicProject(f, Encoding.Unicode);

                    return adHocPrjFileInfo.ProjectContent;
                }
            }

            // document is totally empty
            return null;
        }
    }
}
