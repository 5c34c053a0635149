/*
 * Redirects external file references of a List & Label project into the repository. It subscribes
 * to the instance's file-name and object-load events and swaps each matching file path for a
 * repository ID. Images are imported directly. Referenced sub-projects are opened on a fresh
 * ListLabel on a worker thread, with a child handler attached so their own references are handled
 * the same way before the processed copy is saved to the temp directory and imported. Every
 * handler in one chain shares a ProjectImportContext. Only the root-monitoring handler disposes
 * that context and detaches from the root instance, so it must be disposed once loading ends.
 */
using evrilix.ListLabel23.Dom;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;

namespace evrilix.ListLabel23.Repository
{
    /// <summary>
    /// USED INTERNALLY. Not supported or documented.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [System.ComponentModel.Browsable(false)]
    public class AutoRepositoryImportHandler : IDisposable
    {
        /// <summary>
        /// Maintains the currently active import context; this context is shared among nested import handlers
        /// </summary>
        private class ProjectImportContext : IDisposable
        {
            /// <summary>
            /// True only when the context created its own RepositoryImportUtil; a util passed in by
            /// the caller is left for the caller to dispose.
            /// </summary>
            private bool disposeImportUtil;
            public ListLabel RootListLabelInstance { get; private set; }
            public RepositoryImportUtil RepositoryImportUtil { get; private set; }

            /// <summary>
            /// Every handler in the chain logs through the root instance's logger, including child
            /// handlers attached to sub-project instances.
            /// </summary>
            public ILlLogger Log { get { return RootListLabelInstance.Logger; } }

            public ProjectImportContext(ListLabel rootLL, RepositoryImportUtil importUtil = null)
            {
                RootListLabelInstance = rootLL;
                if (importUtil == null)
                {
                    this.disposeImportUtil = true;
                    RepositoryImportUtil = new RepositoryImportUtil(rootLL.FileRepository);
                }
                else
                    RepositoryImportUtil = importUtil;
            }


            #region IDisposable Support
            private bool disposedValue = false; // Dient zur Erkennung redundanter Aufrufe.

            /// <summary>
            /// Only the first call with disposing set does any work. Afterwards
            /// RepositoryImportUtil is null, so handlers must not use the context after the root
            /// handler is disposed.
            /// </summary>
            protected virtual void Dispose(bool disposing)
            {
                if (!disposedValue)
                {
                    if (disposing)
                    {
                        if (disposeImportUtil)
                        {
                            RepositoryImportUtil.Dispose();
                        }
                        RepositoryImportUtil = null;
                    }


                    disposedValue = true;
                }
            }


            public void Dispose()
            {
                Dispose(true);
            }
            #endregion
        }

        /// <summary>
        /// The same instance is handed to every child handler, so imports done while processing
        /// nested sub-projects go through one RepositoryImportUtil.
        /// </summary>
        readonly ProjectImportContext _importContext;
        /// <summary>
        /// Events whose LoadType differs from this value are ignored by both event handlers.
        /// </summary>
        readonly LlProjectLoadType _expectedProjectLoadType;
        readonly string _tempDir;
        /// <summary>
        /// Decides in Dispose whether this handler owns the shared context and the root event
        /// subscription; child handlers get false.
        /// </summary>
        readonly bool _isMonitorOfRootProject;

        /// <summary>
        /// Activates an AutoImportHandler of the specified type for the given List &amp; Label instance
        /// </summary>
        /// <param name="ll">List &amp; Label instance to monitor.</param>
        /// <param name="expectedLoadType">Load type to react on or to ignore.</param>
        /// <param name="projectFile">List &amp; Label project that is monitored with regard to filename requests.</param>
        /// <param name="tempDir">Temporary directory to put intermediate project files in.</param>
        public AutoRepositoryImportHandler(ListLabel ll, LlProjectLoadType expectedLoadType, string projectFile, string tempDir)
        {
            if (ll == null || ll.FileRepository == null)
            {
                throw new ArgumentException("ListLabel.FileRepository was not specified.");
            }

            _importContext = new ProjectImportContext(ll);
            _expectedProjectLoadType = expectedLoadType;
            _tempDir = tempDir;
            _isMonitorOfRootProject = true;

            // The subscription stays until Dispose, because only Dispose detaches from the root
            // instance.
            AttachImportHandlerTo(ll, projectFile);
        }

        /// <summary>
        /// Used to process a project that is loaded by the link(s) of an already existing AutoImportHandler instance!
        /// </summary>
        /// <param name="ll">List &amp; Label instance to monitor.</param>
        /// <param name="importUtil">RepositoryImportUtil to use for import.</param>
        /// <param name="tempDir">Temporary directory to put intermediate project files in.</param>
        internal AutoRepositoryImportHandler(ListLabel ll, RepositoryImportUtil importUtil, string tempDir)
        {
            if (ll == null || ll.FileRepository == null)
            {
                throw new ArgumentException("ListLabel.FileRepository was not specified.");
            }

            // The supplied importUtil makes the context leave its disposal to the caller.
            _importContext = new ProjectImportContext(ll, importUtil);
            // No events are attached by this constructor, so this filter value only matters if
            // events reach the instance some other way; the instance can still call
            // ProcessProjectAndAddToRepository, which builds its own child handlers.
            _expectedProjectLoadType = (LlProjectLoadType)(-1);
            _tempDir = tempDir;
            _isMonitorOfRootProject = true;
        }


        /// <summary>
        /// Constructs a minimal sub-handler that inherits all relevant non-instance members of the parent ImportHandler.
        /// </summary>
        /// <param name="importContext">Parent import content that is passed down.</param>
        /// <param name="expectedLoadType">LoadType this handler should process.</param>
        /// <param name="tempDir">Temporary directory</param>
        private AutoRepositoryImportHandler(ProjectImportContext importContext, LlProjectLoadType expectedLoadType, string tempDir)
        {
            // The parent's context is reused rather than copied, and the child does not dispose
            // it.
            _importContext = importContext;
            _expectedProjectLoadType = expectedLoadType;
            _tempDir = tempDir;
            _isMonitorOfRootProject = false;
        }


        /// <summary>
        /// Subscribes this instance's two event handlers on the given ListLabel. Each call must be
        /// matched by DetachFromListLabel on the same instance, or the handlers stay subscribed.
        /// </summary>
        private void AttachImportHandlerTo(ListLabel ll, string nameOfMonitoredProject)
        {
            if (disposedValue) {
                throw new ObjectDisposedException(nameof(AutoRepositoryImportHandler));
            }

            _importContext.Log.Debug(LogCategory.Net, 
                "[AutoRepositoryImportHandler] Started monitoring object load events of project '{0}'", nameOfMonitoredProject);

            ll.QueryFileNameReplacement += Ll_QueryFileNameReplacement;
            ll.QueryObjectLoadAllowed += Ll_QueryObjectLoadAllowed;
        }

        private void DetachFromListLabel(ListLabel ll, string pathOfMonitoredProject)
        {
            if (disposedValue) {
                throw new ObjectDisposedException(nameof(AutoRepositoryImportHandler));
            }

            ll.QueryFileNameReplacement -= Ll_QueryFileNameReplacement;
            ll.QueryObjectLoadAllowed -= Ll_QueryObjectLoadAllowed;

            _importContext.Log.Debug(LogCategory.Net, 
                "[AutoRepositoryImportHandler] Stopped monitoring object load events of project '{0}'", pathOfMonitoredProject);
        }

        /// <summary>
        /// Drops events for other load types and forwards the rest to the virtual hook, which does
        /// nothing in this class.
        /// </summary>
        private void Ll_QueryObjectLoadAllowed(object sender, QueryObjectLoadAllowedEventArgs e)
        {
            if (disposedValue) {
                throw new ObjectDisposedException(nameof(AutoRepositoryImportHandler));
            }
            if(e.LoadType != _expectedProjectLoadType)
            {
                return;
            }

            this.QueryObjectLoadAllowed(sender, e);
        }

        /// <summary>
        /// Extension point for subclasses; it is reached only for events whose LoadType matches the
        /// expected one.
        /// </summary>
        protected virtual void QueryObjectLoadAllowed(object sender, QueryObjectLoadAllowedEventArgs e)
        {
        }

        /// <summary>
        /// Rewrites e.FilepathOrRepositoryId in place. Paths already imported are swapped for the
        /// known ID, images are imported, project-like references are processed recursively, and
        /// anything else is left unchanged.
        /// </summary>
        private void Ll_QueryFileNameReplacement(object sender, QueryFileNameReplacementEventArgs e)
        {
            if (disposedValue) {
                throw new ObjectDisposedException(nameof(AutoRepositoryImportHandler));
            }
            if(e.LoadType != _expectedProjectLoadType)
            {
                return;
            }
            var filepath = e.FilepathOrRepositoryId;
            // A null or empty path leaves the reference as it is.
            if(string.IsNullOrEmpty(filepath))
            {
                return;
            }

            _importContext.Log.Debug(LogCategory.Net, 
                "[AutoRepositoryImportHandler] Trying to import external file reference ({1}): {0}", filepath, e.ItemType.ToString());

            // Has filepath already been imported to repository?
            // If yes, directly substitute its repo id.
            if (_importContext.RepositoryImportUtil.TryGetPreviouslyImportedItem(filepath, out string repositoryId))
            {
                _importContext.Log.Debug(LogCategory.Net,
                    "[AutoRepositoryImportHandler] File has already been imported, reusing repository item '{0}'.", repositoryId);

                e.FilepathOrRepositoryId = repositoryId;
                return;
            }
            else if (!File.Exists(filepath))
            {
                // A missing file keeps its original path; only a warning is logged.
                _importContext.Log.Warn(LogCategory.Net,
                    "[AutoRepositoryImportHandler] File does not exist!");
                return;
            }
            else
            {

                // An image needs no sub-processing, so it is imported through the instance that
                // raised the event.
                if(e.ItemType == LlItemPathReplaceFileType.Image)
                {
                    e.FilepathOrRepositoryId = _importContext.RepositoryImportUtil.ImportImageFile((ListLabel)sender, filepath);
                }
                else if(e.ItemType == LlItemPathReplaceFileType.Drilldown ||
                    e.ItemType == LlItemPathReplaceFileType.ReportSection_GTC ||
                    e.ItemType == LlItemPathReplaceFileType.ReportSection_Index ||
                    e.ItemType == LlItemPathReplaceFileType.ReportSection_TOC ||
                    e.ItemType == LlItemPathReplaceFileType.Template)
                {
                    // If sender is not a ListLabel, the cast yields null and
                    // ProcessProjectAndAddToRepository throws ArgumentNullException.
                    e.FilepathOrRepositoryId = ProcessProjectAndAddToRepository(filepath, sender as ListLabel);
                }
                else
                {
                    // Unsupported item types keep their original path.
                    _importContext.Log.Warn(LogCategory.Net, "[AutoRepositoryImportHandler] Auto-Import of external file into repository not possible, unknown file type: " + e.ItemType);
                    return;
                }
            }

            // Reached only after the path has been replaced by a newly imported item.
            _importContext.Log.Debug(LogCategory.Net,
                "[AutoRepositoryImportHandler] Replaced '{0}' with '{1}'", filepath, e.FilepathOrRepositoryId);
        }


        /// <summary>
        /// Copies the sub-project to the temp directory with its own references replaced, imports
        /// that copy, and returns the new repository ID. The temp copy is deleted once the import
        /// ends, whether or not it succeeds.
        /// </summary>
        internal string ProcessProjectAndAddToRepository(string sourceFilePath, ListLabel rootLL, string predefinedRepositoryId = null)
        {
            if (rootLL == null) throw new ArgumentNullException("rootLL");
            if (string.IsNullOrEmpty(sourceFilePath)) throw new ArgumentException("File path must not be null/empty.", "sourceFilePath");

            // Resolves a relative path against the current directory, so later steps and the log
            // see an absolute path.
            sourceFilePath = Path.GetFullPath(sourceFilePath);
            // For example, "C:\a\sub.lst" with temp directory "C:\tmp" becomes "C:\tmp\sub.lst".
            string destinationFile = Path.Combine(_tempDir, Path.GetFileName(sourceFilePath));

            _importContext.Log.Debug(LogCategory.Net,
                "[AutoRepositoryImportHandler] Started processing sub project '{0}' to temporary project '{1}'.", sourceFilePath, destinationFile);

            // The child watches DesignOrDOM loads because ProcessSubProject opens the sub-project
            // through the DOM. Disposing it leaves the shared context intact, since it is not the
            // root monitor.
            using (var handler = new AutoRepositoryImportHandler(
                importContext: this._importContext,
                expectedLoadType: LlProjectLoadType.DesignOrDOM,
                tempDir: this._tempDir))
            {
                handler.ProcessSubProject(sourceFilePath, destinationFile);
            }
            try
            {

                _importContext.Log.Debug(LogCategory.Net,
                    "[AutoRepositoryImportHandler] Importing processed sub project '{0}' to repository.", destinationFile);

                // The type is read from the processed copy through the root instance's core.
                var llProject = _importContext.RootListLabelInstance.Core.LlUtilsGetProjectType(destinationFile);

                // Maps the project type to its item type string, for example List to
                // "ll/project/lst".
                string itemType = RepositoryItemType.FromLlProject(llProject).Value;

                string llRepoId = _importContext.RepositoryImportUtil.SetItemFromFile(_importContext.RootListLabelInstance, destinationFile, itemType, predefinedRepositoryId, null);

                _importContext.Log.Debug(LogCategory.Net,
                    "[AutoRepositoryImportHandler] Finished repository import of sub project '{0}', Repository ID is '{1}'.", sourceFilePath, llRepoId);

                return llRepoId;
            }
            finally
            {
                // Remove temporary project again
                File.Delete(destinationFile);
            }
        }

        /// <summary>
        /// Imports the specified subproject <paramref name="sourceProjectPath"/> into the specified <paramref name="targetProjectPath"/> backup file
        /// by opening it on a new LL instance with this handler monitoring it too.
        /// </summary>
        /// <param name="sourceProjectPath">Path to project file that is processed.</param>
        /// <param name="targetProjectPath">Path of project file that contains the imported information of <paramref name="sourceProjectPath"/>.</param>
        private void ProcessSubProject(string sourceProjectPath, string targetProjectPath)
        {
            // Runs the load and save synchronously from the caller's view, since Join blocks until
            // the worker thread ends.
            if (disposedValue) {
                throw new ObjectDisposedException(nameof(AutoRepositoryImportHandler));
            }

            Exception innerException = null;

            // An exception thrown on the worker thread would not reach this caller, so it is
            // captured in innerException and rethrown after Join.
            Thread thread = new Thread(() =>
            {
                // Create a new List & Labels control, because we cannot reset a control for re-use.
                using (ListLabel subLL = new ListLabel())
                {
                    // Use parent file repository!
                    subLL.FileRepository = _importContext.RootListLabelInstance.FileRepository;

                    // Auto-Import all sub files of the subproject
                    AttachImportHandlerTo(subLL, sourceProjectPath);

                    try
                    {
                        // ... load sub project (parameters, database settings, layouts, ...)
                        using (var project = GetProjectOfType(subLL, sourceProjectPath))
                        {
                            // Opening the project on subLL raises the file-name events that the
                            // attached handler answers, so nested references are replaced while it
                            // loads.
                            project.Open(sourceProjectPath, evrilix.ListLabel23.Dom.LlDomFileMode.Open, evrilix.ListLabel23.Dom.LlDomAccessMode.ReadWrite, true);

                            // If no project description has been set, set it to the file name since this is a mandatory field in v25+
                            if (string.IsNullOrEmpty(project.ProjectParameters[LlProjectParameter.ProjectDescription].Contents))
                            {
                                // For example, "C:\a\sub.lst" gets the description "sub".
                                project.ProjectParameters[LlProjectParameter.ProjectDescription].Contents = Path.GetFileNameWithoutExtension(sourceProjectPath);
                            }

                            // Overwrite backup!
                            project.Save(targetProjectPath);
                        }
                    }
                    catch (Exception ex)
                    {
                        _importContext.Log.Error(LogCategory.Net, 
                            "[AutoRepositoryImportHandler] Exception while processing sub project ({0}): {1}", sourceProjectPath, ex.ToString());
                        // Only the exception is kept; the project is not saved when this path is
                        // taken.
                        innerException = ex;
                    }
                    finally
                    {
                        // Runs on success and failure, so subLL's events are removed before it is
                        // disposed.
                        DetachFromListLabel(subLL, sourceProjectPath);
                    }
                }
            });

            thread.Start();
            thread.Join();

            if (innerException != null)
            {
                // Wraps the worker's exception so that its original stack trace is kept as
                // InnerException.
                throw new Exception("Exception while processing subproject. See InnerException for details", innerException);
            }
        }


        /// <summary>
        /// Builds the DOM project class matching the file's project type. An unknown type throws,
        /// and within ProcessSubProject that exception ends up wrapped and rethrown.
        /// </summary>
        private Dom.ProjectBase GetProjectOfType(ListLabel ll, string filePath)
        {
            var type = ll.Core.LlUtilsGetProjectType(filePath);
            switch (type)
            {
                case LlProject.List: return new ProjectList(ll);
                case LlProject.Label: return new ProjectLabel(ll);
                case LlProject.Card: return new ProjectCard(ll);
                case LlProject.Index: return new ProjectIndex(ll);
                case LlProject.ReverseSide: return new ProjectReverseSide(ll);
                case LlProject.TableOfContents: return new ProjectTableOfContents(ll);
                default: throw new NotImplementedException("Tried to create DOM project for unknown project type: " + type);
            }
        }

        #region IDisposable Support
        private bool disposedValue = false; // Dient zur Erkennung redundanter Aufrufe.

        /// <summary>
        /// The root monitor disposes the shared context and unsubscribes from the root instance; a
        /// child only marks itself disposed. Once this flag is set, every event handler throws
        /// ObjectDisposedException.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    if (_isMonitorOfRootProject)
                    {
                        _importContext.Dispose();

                        // Detaching still works after the context is disposed, because disposal
                        // clears only RepositoryImportUtil and leaves RootListLabelInstance and
                        // its logger in place.
                        DetachFromListLabel(_importContext.RootListLabelInstance, "[root]");
                    }
                }

                disposedValue = true;
            }
        }


        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
