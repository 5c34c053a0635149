/*
 * Binds an ad-hoc designer session to one project item in an IRepository. Given a null id, the
 * constructor creates a new item with RepositoryImportUtil; otherwise it validates the id and
 * reads the project type and content once. LoadProject returns that cached content on its first
 * call and reads from the repository after that. SaveProject writes the combined project back as
 * UTF-16 with a byte order mark, after updating the item's empty flag, modification time and
 * descriptor.
 */
namespace evrilix.ListLabel23.AdhocDesign.SessionHandling
{
    using System;
    using System.IO;
    using System.Text;
    using System.Threading;

    using evrilix.ListLabel23.Repository;
    using evrilix.ListLabel23.AdhocDesign.Utils;
    using evrilix.ListLabel23.AdhocDesign.ObjectModel;

    /// <summary>
    /// A <see cref="AdhocDesignerSessionBase"/>, which works on items in a .ll repository.
    /// </summary>
    public class AdhocDesignerSessionRepositoryBased : AdhocDesignerSessionBase
    {
        private readonly RepositoryItem _repoItem;
        private readonly IRepository _repository;
        private readonly string _projectType;
        private string _cachedProjectContent;

        internal AdhocDesignerSessionRepositoryBased(
            string repositoryItemId,
            IRepository repository,
            AdhocDesignerSessionOptionsBase options)
            : base(options)
        {
            _repository = repository ?? throw new ArgumentNullException("repository");
            // A null id means a new item. There is no stored content to read the type from, so it
            // comes from the options' DefaultProjectType.
            if (repositoryItemId == null)
            {
                using (var util = new RepositoryImportUtil(repository))
                {
                    var newId = util.CreateNewProject(LlProject.List, null);
                    _repoItem = repository.GetItem(newId);
                }

                // initialize new repository item
                _projectType = options.DefaultProjectType.ToString();
            }
            else
            {
                // The checks run in this order: id format, then existence, then item type. A
                // malformed id therefore fails before the repository is queried.
                if (!RepositoryItem.IsValidItemId(repositoryItemId))
                {
                    throw new ArgumentException("The specified item id is invalid.", "repositoryItemId");
                }

                if (!repository.ContainsItem(repositoryItemId))
                {
                    throw new ArgumentException("The specified item does not exist in the repository. To create a new item, specify null for the item id and use the RepositoryItemId property to get the created id.");
                }

                _repoItem = repository.GetItem(repositoryItemId);

                if (!RepositoryItemType.IsProjectType(_repoItem.Type, false))
                {
                    throw new ListLabelException("The specified repository item is not a project.");
                }

                // An empty item has nothing to extract, so the default type is used and
                // _cachedProjectContent stays null.
                if (_repoItem.IsEmpty)
                {
                    _projectType = options.DefaultProjectType.ToString();
                }
                else
                {
                    using (var f = new MemoryStream())
                    {
                        repository.LoadItem(repositoryItemId, f, CancellationToken.None);
                        // Writing into the stream leaves its position after the written bytes, so
                        // it is rewound to let the extractor read from the start.
                        f.Seek(0, SeekOrigin.Begin);
                        var adHocPrjFileInfo = ProjectMergeUtil.ExtractAdhocProjectDataFromClassicProject(f, Encoding.Unicode);
                        if (adHocPrjFileInfo == null)
                        {
                            throw new ListLabelException("The specified repository item does not contain an Ad-hoc Designer project.");
                        }

                        _projectType = adHocPrjFileInfo.ProjectType;
                        // The content is cached so that the first LoadProject call does not load
                        // the item a second time.
                        _cachedProjectContent = adHocPrjFileInfo.ProjectContent;
                    }
                }
            }
        }

        /// <inheritdoc/>
        protected override string LoadProject()
        {
            // The cached content is handed out once and then cleared. Later calls therefore read
            // whatever has been saved since, rather than the constructor's snapshot.
            if (_cachedProjectContent != null)
            {
                var c = _cachedProjectContent;
                _cachedProjectContent = null;
                return c;
            }

            if (_repoItem.IsEmpty)
            {
                // no project available
                return null;
            }

            using (var f = new MemoryStream())
            {
                _repository.LoadItem(this.RepositoryItemId, f, CancellationToken.None);
                // An item with no bytes yields null, which the base GetProject treats as a reason
                // to build and serialize a new project.
                if (f.Length == 0)
                {
                    return null;
                }

                f.Seek(0, SeekOrigin.Begin);
                var adHocPrjFileInfo = ProjectMergeUtil.ExtractAdhocProjectDataFromClassicProject(f, Encoding.Unicode);

                return adHocPrjFileInfo.ProjectContent;
            }
        }

        /// <summary>
        /// Gets the repository item identifier.
        /// </summary>
        /// <value>
        /// The repository item identifier.
        /// </value>  
        /// <remarks>
        /// This property can be used to get the repository item identifier, if the session is to create a new repository item (constructed with <c>null</c> for the item id).
        /// </remarks>
        public string RepositoryItemId
        {
            get { return _repoItem.InternalID; }
        }

        /// <summary>
        /// Saves the current project into a .ll repository item.
        /// </summary>
        /// <param name="combinedProject">the combined project.</param>
        /// <param name="context">the save context.</param>
        /// <exception cref="AdhocProjectSaveException">if an error occured saving the combined project.</exception>
        public override void SaveProject(string combinedProject, SaveProjectContext context)
        {
            // IsEmpty is cleared before storing, so later LoadProject calls read the saved bytes
            // instead of returning null.
            _repoItem.IsEmpty = false;
            _repoItem.LastModificationUTC = DateTime.UtcNow;

            // The item's descriptor string is parsed, given the project title as its UI name, and
            // serialized back before the item is stored.
            var descParser = RepositoryItemDescriptor.LoadFromDescriptorString(_repoItem.Descriptor);

            descParser.SetUIName(0, context.Project.Title);
            _repoItem.Descriptor = descParser.SerializeToString();

            var resultBytes = Encoding.Unicode.GetBytes(combinedProject);
            var unicodeBOM = Encoding.Unicode.GetPreamble();
            // The capacity is preset to the BOM plus the payload; a 10-character project gives 2 +
            // 20 = 22 bytes. The stream is rewound after writing so CreateOrUpdateItem reads from
            // the first byte.
            using (var f = new MemoryStream(unicodeBOM.Length + resultBytes.Length))
            {
                f.Write(unicodeBOM, 0, unicodeBOM.Length);
                f.Write(resultBytes, 0, resultBytes.Length);
                f.Seek(0, SeekOrigin.Begin);
                _repository.CreateOrUpdateItem(_repoItem, null, f);
            }
        }

        /// <inheritdoc/>
        protected override string GetProjectType()
        {
            return _projectType;
        }
    }
}
