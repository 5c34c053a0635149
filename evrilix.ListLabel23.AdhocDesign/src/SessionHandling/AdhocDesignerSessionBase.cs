namespace evrilix.ListLabel23.AdhocDesign.SessionHandling
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.IO;
    using System.Security.Principal;
    using System.Threading;

    using evrilix.ListLabel23.DataProviders;
    using evrilix.ListLabel23.AdhocDesign.Converter;
    using evrilix.ListLabel23.AdhocDesign.ObjectModel;
    using evrilix.ListLabel23.AdhocDesign.Utils;

    /// <summary>
    /// The base class for a <see cref="IAdhocDesignerSession"/>, which is used to handle the ad-hoc designer server-side logic.
    /// </summary>   
    public abstract class AdhocDesignerSessionBase : IAdhocDesignerSession, IDisposable
    {
        private readonly string _sessionId;
        private readonly Lazy<IAdhocDesignJobProcessor> _jobProcessor;
        private readonly AdhocDesignerSessionOptionsBase _options;
        private DbStructure _cachedDbStructure;
        private string _projectType;
        private string _sessionTempDirectory;

        /// <summary>
        /// Initializes a new instance of the <see cref="AdhocDesignerSessionBase"/> class.
        /// </summary>
        /// <param name="options">the session options.</param>
        /// <remarks>
        /// This option constructor will automatically create a new session identifier.
        /// </remarks>
        public AdhocDesignerSessionBase(AdhocDesignerSessionOptionsBase options)
            : this(Guid.NewGuid().ToString("D"), options)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AdhocDesignerSessionBase"/> class.
        /// </summary>
        /// <param name="sessionId">the specific session identifier.</param>
        /// <param name="options">the session options.</param>
        public AdhocDesignerSessionBase(string sessionId, AdhocDesignerSessionOptionsBase options)
        {
            // Checked before Validate, which would fail with a NullReferenceException instead.
            if (options == null)
            {
                throw new ArgumentNullException("options");
            }

            options.Validate();

            _sessionId = sessionId;
            _options = options;
            // The processor is built on first use only, and at most once even with parallel
            // requests.
            _jobProcessor = new Lazy<IAdhocDesignJobProcessor>(this.InitDesignerJobProcessor, LazyThreadSafetyMode.ExecutionAndPublication);
        }

        /// <inheritdoc/>
        public string SessionId
        {
            get { return _sessionId; }
        }

        /// <summary>
        /// Gets the type of the project.
        /// </summary>
        public string ProjectType
        {
            get
            {
                // The type is asked from storage once and then cached; derived classes fix it in
                // their constructors.
                if (_projectType == null)
                {
                    _projectType = this.GetProjectType();
                }

                return _projectType;
            }
        }

        /// <summary>
        /// Gets the type of the project in the storage.
        /// </summary>
        /// <returns>the type of the project as string.</returns>
        protected abstract string GetProjectType();

        /// <inheritdoc/>
        public virtual bool CheckAccessFor(IPrincipal user)
        {
            // A disposed session throws instead of denying access, so the cache manager reports it
            // as an error.
            if (this.disposedValue)
            {
                throw new ObjectDisposedException("AdhocDesignerSessionBase");
            }

            // A session without an owner is open to every caller, including unauthenticated ones.
            if (String.IsNullOrEmpty(Options.Owner))
            {
                return true;
            }

            // Both conditions are needed: anonymous identities can carry an empty or matching
            // name.
            return user.Identity.IsAuthenticated && Options.Owner == user.Identity.Name;
        }

        /// <summary>
        /// Preinitialize tables whose schema was already obtained (example: for preview data) to avoid further columns being lazy loaded.
        /// </summary>
        /// <value>
        /// A list of the tables' technical names.
        /// </value>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public HashSet<string> TablesWithPreloadedSchema { get; set; }
        
        /// <summary>
        /// Gets the table/column names and data types from the default <see cref="IDataProvider"/>.
        /// </summary>
        /// <returns>The <see cref="DbStructure"/> describing the data source.</returns>
        public virtual DbStructure GetDataSchema()
        {
            if (this.disposedValue)
            {
                throw new ObjectDisposedException("AdhocDesignerSessionBase");
            }

            // The lock makes parallel requests share one analysis instead of each reading the data
            // source.
            lock (_loadDatasourcesLock)
            {
                // create cached data sources information once...
                if (_cachedDbStructure == null)
                {
                    // The error callback returns true for every table; columns are loaded lazily,
                    // except for tables in TablesWithPreloadedSchema.
                    var analyzer = new DbStructureAnalyzer((table, exception) => true) { SuppressBinaryColumns = true, LazyLoadColumns = true,
                        TablesWithoutLazyLoading = this.TablesWithPreloadedSchema};
                    _cachedDbStructure = analyzer.ExtendDbModelFromDataProvider(null, Options.DataSource);
                }

                return _cachedDbStructure;
            }
        }

        private readonly object _loadDatasourcesLock = new object();

        /// <summary>
        /// Initializes the designer job processor which is used to perform common conversions required by the ad-hoc designer.
        /// </summary>
        protected virtual IAdhocDesignJobProcessor InitDesignerJobProcessor()
        {
            if (this.disposedValue)
            {
                throw new ObjectDisposedException("AdhocDesignerSessionBase");
            }

            return new AdhocDesignJobProcessor(
                this.Options.DataSource,
                new AdhocProcessorOptions() { LicenseInfo = this.Options.LicensingInfo, Language = this.Options.Language, Logger = this.Options.Logger});
        }

        /// <summary>
        /// Gets the inital project based on the designer's session specific information.
        /// </summary>
        public virtual string GetProject()
        {
            if (disposedValue)
            {
                throw new ObjectDisposedException("AdhocDesignerSessionBase");
            }

            var loadedProject = this.LoadProject();
            // An empty string is treated like null, so empty storage also yields a fresh project.
            if (loadedProject == null || loadedProject.Length == 0)
            {
                // initialize new project instance anyway
                loadedProject = AdhocObjectJsonSerializer.Instance.EncodeJson(this.InitializeNewProject());
            }

            return loadedProject;
        }

        /// <summary>
        /// Loads the serialized project from storage.
        /// </summary>
        /// <returns>the loaded project or <c>null</c> if no project is available.</returns>
        protected abstract string LoadProject();

        /// <summary>
        /// Initializes a new instance of the project.
        /// </summary>
        /// <returns>a new .NET object model based <see cref="AdhocProject"/> instance.</returns>
        protected virtual AdhocProject InitializeNewProject()
        {
            if (disposedValue)
            {
                throw new ObjectDisposedException("AdhocDesignerSessionBase");
            }

            AdhocProject project;
            // Only the two known type codes can be created; any other stored type fails here.
            switch (ProjectType)
            {
                case AdhocProject.PROJECTTYPE_SIMPLETABLE:
                    {
                        project = new SimpleTableProject();
                        (project.Layout as TableProjectLayout).PageNumberFormat = PageNumberFormatTypes.Format_Page_X;
                        break;
                    }
                case AdhocProject.PROJECTTYPE_SIMPLECHART:
                    {
                        project = new SimpleChartProject();
                        break;
                    }
                default:
                    throw new NotImplementedException("Cannot create unknown project type: " + ProjectType);
            }

            // Applied after the switch so both project kinds get the configured title.
            project.Title = Options.DefaultProjectTitle;
            return project;
        }

        /// <summary>
        /// Saves the a merged project into the specific storage for this session instance.
        /// </summary>
        /// <param name="serializedProject">
        /// The combined project, containing client- and server-side project files merged together.
        /// </param>
        /// <param name="context">
        /// The save context can be used to get information about the project.
        /// </param>
        /// <exception cref="AdhocProjectSaveException">if the project could not be saved.</exception>
        public abstract void SaveProject(string serializedProject, SaveProjectContext context);

        /// <summary>
        /// Gets the options object with which this session instance was constructed.
        /// </summary>
        /// <value>
        /// The options object with which this session instance was constructed.
        /// </value>
        /// <exception cref="ObjectDisposedException">if the session was disposed by it's creator.</exception>
        public AdhocDesignerSessionOptionsBase Options
        {
            get
            {
                // Most members go through this property, so they all throw after disposal.
                if (disposedValue)
                {
                    throw new ObjectDisposedException("AdhocDesignerSessionBase");
                }

                return _options;
            }
        }

        /// <inheritdoc/>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public IAdhocDesignJobProcessor GetJobProcessor()
        {
            return _jobProcessor.Value;
        }

        #region IDisposable Support

        /// <summary>
        /// Disposes the current item.
        /// </summary>
        /// <param name="disposing">a value indicating whether the dispose was triggered from component or destructor.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    // Checked first so that disposing does not create a processor just to dispose
                    // it.
                    if (_jobProcessor.IsValueCreated)
                    {                        
                        (_jobProcessor.Value as IDisposable)?.Dispose();
                    }

                    if (_sessionTempDirectory != null)
                    {
                        try
                        {
                            // Deletes recursively; failure is only logged, so dispose never throws
                            // because of locked files.
                            Directory.Delete(_sessionTempDirectory, true);
                        }
                        catch (Exception ex)
                        {
                            AdhocDesignLog.For(this).Warn(LogCategory.OperativeData, "AdhocDesigner: Could not delete temp directory ({0}): {1}", _sessionTempDirectory, ex.Message);
                        }
                    }

                    // Set only when disposing is true; a finalizer-style call leaves the session
                    // marked as not disposed.
                    disposedValue = true;
                }
            }    
        }

        /// <summary>Releases unmanaged and - optionally - managed resources.</summary>
        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// A value indicating whether this session has been disposed.
        /// </summary>
        protected bool disposedValue;

        #endregion

        /// <inheritdoc/>
        public virtual string GetSessionSpecificTempDirectory()
        {
            // Created on first request only; Dispose deletes it only if it was created.
            if (this._sessionTempDirectory == null)
            {
                // The session id is part of the path, so each session has its own folder.
                _sessionTempDirectory = Path.Combine(AdhocDesignerBaseConfiguration.BaseTempDirectory, SessionId);
                Directory.CreateDirectory(_sessionTempDirectory);
            }

            return _sessionTempDirectory;
        }
    }
}
