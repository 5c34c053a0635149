using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel23.Repository
{
    /// <summary>
    /// Provides utility functions for importing list & label project files and their dependencies
    /// into a list & label repository.
    /// </summary>
    /// <threadsafety static="true" instance="false"/>
    public class RepositoryImportUtil : IDisposable
    {
        /// <summary>
        /// COM IUnknown pointer to the LlCoreRepository wrapper, passed to every native repository
        /// call. It holds the one reference taken in the constructor and becomes IntPtr.Zero once
        /// released.
        /// </summary>
        private IntPtr _repositoryComWrapper;
        private readonly IRepository _repository;
        /// <summary>
        /// Maps the full path of each file imported through SetItemFromFile to the item ID it
        /// received. Keys are compared case-sensitively by the default string comparer.
        /// </summary>
        private readonly IDictionary<string, string> _importedFiles;

        /// <summary>
        /// Set only by Dispose(bool). SetItemFromFile and SetItemUIName throw
        /// ObjectDisposedException once it is true.
        /// </summary>
        private bool _isDisposed;

        /// <summary>
        /// Initializes a new instance of the <see cref="RepositoryImportUtil"/> class.
        /// </summary>
        /// <param name="targetRepository">The target repository.</param>
        public RepositoryImportUtil(IRepository targetRepository)
        {
            // Rejected before the wrapper is built, so no COM reference is taken for a null
            // repository.
            if (targetRepository == null) throw new ArgumentNullException("targetRepository");
            _repository = targetRepository;
            // GetIUnknownForObject adds a reference that only the Marshal.Release in Dispose(bool)
            // balances. The same repository is then reached both through this pointer for native
            // calls and directly through _repository.
            _repositoryComWrapper = Marshal.GetIUnknownForObject(new LlCoreRepository(targetRepository));
            _importedFiles = new Dictionary<string, string>();
        }

        /// <summary>
        /// Creates a new project item in the repository, depending on the provided project type.
        /// </summary>
        /// <param name="projectType">Type of the project to create.</param>
        /// <param name="uiName">Optional parameter; Specifies a value for the <c>UIName</c> attribute
        /// of the newly created repository item descriptor for the invariant culture. No name is set if left <c>null</c>.</param>
        /// <returns>
        /// The ID of the newly created project repository item.
        /// This ID can be used to check out the repository item and to set the associated output file.
        /// </returns>
        /// <exception cref="ArgumentException">Only the following project types are supported: Invoice, Label, Listing, EMailTemplate, ArchiveTemplate.</exception>
        public string CreateNewProject(LlProject projectType, string uiName = null)
        {
            // Create new repository item ID
            string newItemId = LlCore.LlRepositoryGetNewId();

            // Create project repository item with supplied ID and without any content.
            LlCore.LlRepositoryCreateItemForType(_repositoryComWrapper, RepositoryItemType.FromLlProject(projectType).Value, newItemId, null);

            // Set the user-understandable name if given.
            if (!String.IsNullOrEmpty(uiName))
            {
                // Must run after the item is created, because SetItemUIName reads the existing
                // descriptor back from the repository. The invariant culture's LCID is 127, so the
                // name is set for that culture only, not for culture 0.
                SetItemUIName(newItemId, uiName, CultureInfo.InvariantCulture.LCID);
            }

            return newItemId;
        }

        /// <summary>
        /// Imports a project file into the repository.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="filePath">The full path to a project (*.lst, *.lbl, *.aut) or update (*.eml, *.emx) file.</param>
        /// <param name="userImportData">A value using the format <c>"&lt;METHOD&gt;{COLUMN}TARGETPATH"</c>
        /// that indicates what import method is used and where to look for the main project item's output file.
        /// It is typically useful for reimporting a project file that was exported into an archive
        /// and has already been added to the repository of parent project that referenced this archive.
        /// For a detailed list of the supported import methods and their respective syntax, see the API reference documentation
        /// of the C# method <c>LlRepositoryCopyFilesToRepository()</c> in the list &amp; label Programmer Guide.</param>
        /// <param name="printerConfigFile">Specifies the full file path of the printer configuration
        /// (LabelSheet.xml) file to import for the new project.</param>
        /// <param name="sketchImageFile">Specifies the full file path of a project's sketch image file to import.</param>
        /// <returns>The ID which was assigned to the project repository item.</returns>
        public string ImportProjectFile(ListLabel ll, string filePath, string userImportData = null, string printerConfigFile = null, string sketchImageFile = null)
        {
            // Import the project main file.
            string projectItemId = SetItemFromFile(ll, filePath, RepositoryItemType.FromLlProject(ll.Core.LlUtilsGetProjectType(filePath)).Value, null, null, userImportData);

            // Import the printer configuration file as child of the project item.
            if (printerConfigFile != null)
            {
                // Child items are imported after the main file because they need projectItemId as
                // their parent. The same userImportData is passed on to each child import.
                SetItemFromFile(ll, printerConfigFile, RepositoryItemType.PrinterConfig.Value, null, projectItemId, userImportData);
            }
            // Import the project sketch image as child of the project item.
            if (sketchImageFile != null)
            {
                // Independent of the printer config: none, either or both children may be
                // imported.
                SetItemFromFile(ll, sketchImageFile, RepositoryItemType.SketchImage.Value, null, projectItemId, userImportData);
            }

            return projectItemId;
        }

        /// <summary>
        /// Tries to return the ID of a project item that was imported before using <see cref="RepositoryImportUtil.ImportProjectFile"/> or
        /// <see cref="RepositoryImportUtil.ImportProjectFileWithDependencies"/> using this repository instance.
        /// The given file path must exactly match with what was previously given to the import function as project file path argument.
        /// </summary>
        /// <param name="originalFilePath">Specifies the the original project file path that was previously given to the import function.</param>
        /// <param name="assignedRepositoryItemId">Returns the repository item ID that was assigned to the matching project item. This parameter is set to <c>null</c> if there was no matching project item previously imported.</param>
        /// <returns><c>True</c> if the project file was imported before, otherwise <c>false</c>.</returns>
        public bool TryGetPreviouslyImportedItem(string originalFilePath, out string assignedRepositoryItemId)
        {
            // Keys were stored through Path.GetFullPath, so only the normalized full path in the
            // same casing matches. For example, importing "C:\p\..\a.lst" stores "C:\a.lst". A
            // null path throws ArgumentNullException; a miss returns false and sets the out value
            // to null.
            return _importedFiles.TryGetValue(originalFilePath, out assignedRepositoryItemId);
        }

        /// <summary>
        /// Imports a project file into the repository, including all dependencies this project has.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="projectFilePath">The full path to a project (*.lst, *.lbl, *.aut) or update (*.eml, *.emx) file.</param>
        /// <param name="repositoryItemId">The repository item ID to assign to the project item, or <c>null</c> to auto-generate an ID for this item.</param>
        /// <returns>The ID which was assigned to the project repository item.</returns>
        public string ImportProjectFileWithDependencies(ListLabel ll, string projectFilePath, string repositoryItemId = null)
        {
            // Validate the repository item ID, if assigned.
            if (!String.IsNullOrEmpty(repositoryItemId) && !RepositoryItem.IsValidItemId(repositoryItemId))
            {
                // A null or empty ID skips this check and is passed on so that an ID is generated
                // automatically.
                throw new ArgumentException("The provided repository item ID has an invalid format.", "repositoryItemId");
            }
            // Use automatic import handler class that helps us import dependency project files too.
            using (var importHandler = new AutoRepositoryImportHandler(ll, this, Path.GetTempPath()))
            {
                // Import the project file and all its referenced project into the item repository
                // that are found in the parent project's data source strings.
                return importHandler.ProcessProjectAndAddToRepository(projectFilePath, ll, repositoryItemId);
            }
        }

        /// <summary>
        /// Imports an ArcGIS shapefile's main shape (*.shp) and database (*.dbf) file into the repository.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="shpFilePath">The full path to the *.shp file to import.</param>
        /// <param name="dbfFilePath">The full path to the *.dbf file to import.</param>
        /// <param name="userImportData">The user import data parameter that specifies the <c>UserImportData</c> attribute
        /// of the newly created repository item.
        /// See <c>llRepositoryCreateItemFromFile()</c> for further details.</param>
        /// <returns>A tuple consisting of the ID of the main shapefile project repository item (as <c>Item1</c>)
        /// and the ID of the linked shapefile database project repository item (as <c>Item2</c>)
        /// newly added into the repository.</returns>
        /// <exception cref="System.IO.FileNotFoundException">One of the provided file paths are invalid or the files are missing.</exception>
        public Tuple<string, string> ImportShapefile(ListLabel ll, string shpFilePath, string dbfFilePath, string userImportData = null)
        {
            // Import the main shapefile repository item.
            string shapefileItemId = SetItemFromFile(ll, shpFilePath, RepositoryItemType.Shapefile.Value, null, null, userImportData);
            // Import the DBF file as a child of the main shapefile repository item.
            string linkedDbfItemId = SetItemFromFile(ll, dbfFilePath, RepositoryItemType.ShapefileDatabase.Value, null, shapefileItemId, userImportData);

            // Set a user-understandable name for the main shapefile item descriptor.
            SetItemUIName(shapefileItemId, Path.GetFileName(shpFilePath), CultureInfo.InvariantCulture.LCID);

            // Item1 is the .shp item and Item2 its .dbf child. The UIName is set only after both
            // imports, so if the .dbf import throws, the .shp item already exists without a name.
            return new Tuple<string, string>(shapefileItemId, linkedDbfItemId);
        }

        /// <summary>
        /// Imports a PDF file into the repository, to be used either as a PDF table in the project using the repository based PCRE variant
        /// or for drawing a background under each drawn listing and invoice generated using the repository based print API.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="filePath">The full path to the PDF file.</param>
        /// <param name="userImportData">The user import data parameter that specifies the <c>UserImportData</c> attribute
        /// of the newly created repository item.
        /// See <c>llRepositoryCreateItemFromFile()</c> for further details.</param>
        /// <returns>The ID of the imported repository item.</returns>
        public string ImportPdfFile(ListLabel ll, string filePath, string userImportData = null)
        {
            // A null parent makes the PDF a top-level item, and a null item ID lets
            // SetItemFromFile generate one.
            return SetItemFromFile(ll, filePath, RepositoryItemType.PDF.Value, null, null, userImportData);
        }

        /// <summary>
        /// Imports an image file into the repository, to be used on design time for image elements or during printing
        /// for drawing an image on each drawn listing or invoice.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="filePath">The full path to the image file.</param>
        /// <param name="userImportData">The user import data parameter that specifies the <c>UserImportData</c> attribute
        /// of the newly created repository item.
        /// See <c>llRepositoryCreateItemFromFile()</c> for further details.</param>
        /// <returns>The ID of the imported repository item.</returns>
        public string ImportImageFile(ListLabel ll, string filePath, string userImportData = null)
        {
            return SetItemFromFile(ll, filePath, RepositoryItemType.Image.Value, null, null, userImportData);
        }

        /// <summary>
        /// Imports a project's reverse side background project into the repository.
        /// Only invoice projects can make use of reverse sides and therefore have a reverse side background.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="filePath">The full path to the invoice label project (*.lbl) file.</param>
        /// <param name="userImportData">The user import data parameter that specifies the <c>UserImportData</c> attribute
        /// of the newly created repository item.
        /// See <c>llRepositoryCreateItemFromFile()</c> for further details.</param>
        /// <returns>The ID of the imported repository item.</returns>
        public string ImportReverseSideFile(ListLabel ll, string filePath, string userImportData = null)
        {
            return SetItemFromFile(ll, filePath, RepositoryItemType.ProjectReverseSide.Value, null, null, userImportData);
        }

        /// <summary>
        /// Imports a project's Table of Contents project into the repository.
        /// Only invoice projects can make use of a table of contents.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="filePath">The full path to the invoice label project (*.lbl) file.</param>
        /// <param name="userImportData">The user import data parameter that specifies the <c>UserImportData</c> attribute
        /// of the newly created repository item.
        /// See <c>llRepositoryCreateItemFromFile()</c> for further details.</param>
        /// <returns>The ID of the imported repository item.</returns>
        public string ImportTableOfContentsFile(ListLabel ll, string filePath, string userImportData = null)
        {
            return SetItemFromFile(ll, filePath, RepositoryItemType.ProjectTableOfContents.Value, null, null, userImportData);
        }

        /// <summary>
        /// Imports a project's index list project into the repository.
        /// Only invoice projects can make use of an index list.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="filePath">The full path to the invoice label project (*.lbl) file.</param>
        /// <param name="userImportData">The user import data parameter that specifies the <c>UserImportData</c> attribute
        /// of the newly created repository item.
        /// See <c>llRepositoryCreateItemFromFile()</c> for further details.</param>
        /// <returns>The ID of the imported repository item.</returns>
        public string ImportIndexFile(ListLabel ll, string filePath, string userImportData = null)
        {
            return SetItemFromFile(ll, filePath, RepositoryItemType.ProjectIndex.Value, null, null, userImportData);
        }

        /// <summary>
        /// Imports a printer configuration file (LabelSheet.xml) project into the repository.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="filePath">The full path to the LabelSheet.xml file.</param>
        /// <param name="parentProjectItemId">The ID of the repository project item to import this file to as a child.</param>
        /// <param name="userImportData">The user import data parameter that specifies the <c>UserImportData</c> attribute
        /// of the newly created repository item.
        /// See <c>llRepositoryCreateItemFromFile()</c> for further details.</param>
        /// <returns>The ID of the imported repository item.</returns>
        public string ImportPrinterConfigFile(ListLabel ll, string filePath, string parentProjectItemId, string userImportData = null)
        {
            // Printer configs have to be child items of a (project) parent item.
            if (String.IsNullOrEmpty(parentProjectItemId)) throw new ArgumentNullException("parentProjectItemId");

            // An empty parent ID is rejected as well, even though the exception type names null.
            return SetItemFromFile(ll, filePath, RepositoryItemType.PrinterConfig.Value, null, parentProjectItemId, userImportData);
        }

        /// <summary>
        /// Imports a sketch image project into the repository.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="filePath">The full path to the sketch image file.</param>
        /// <param name="parentProjectItemId">The ID of the repository project item to import this file to as a child.</param>
        /// <param name="userImportData">The user import data parameter that specifies the <c>UserImportData</c> attribute
        /// of the newly created repository item.
        /// See <c>llRepositoryCreateItemFromFile()</c> for further details.</param>
        /// <returns>The ID of the imported repository item.</returns>
        public string ImportSketchImageFile(ListLabel ll, string filePath, string parentProjectItemId, string userImportData = null)
        {
            // Sketch images have to be child items of a (project) parent item.
            if (String.IsNullOrEmpty(parentProjectItemId)) throw new ArgumentNullException("parentProjectItemId");

            return SetItemFromFile(ll, filePath, RepositoryItemType.SketchImage.Value, null, parentProjectItemId, userImportData);
        }

        /// <summary>
        /// A generic function to import a single file into the repository while also specifying every parameter available.
        /// It is recommended that you call one of the methods that is targeted at importing a certain repository item type to have
        /// more support for these file types.
        /// </summary>
        /// <param name="ll">A reference to a list &amp; label object.</param>
        /// <param name="filePath">The full path to the file.</param>
        /// <param name="type">Specifies the type of the repository item, e.g. <see cref="RepositoryItemType.PDF"/>. A full list of supported item types can be found in the <see cref="RepositoryItemType"/> class.</param>
        /// <param name="itemId">The desired repository item ID to use, which has to consist of only alphanumeric characters. You can optionally specify <c>null</c> to let the repository create a unique ID on its own.</param>
        /// <param name="parentId">The pre-determined item ID of a repository item or <c>null</c> in case this item is a project or otherwise does not need a parent item. </param>
        /// <param name="userImportData">The user import data parameter that specifies the <c>UserImportData</c> attribute
        /// of the newly created repository item.
        /// See <c>llRepositoryCreateItemFromFile()</c> for further details.</param>
        /// <returns>The ID assigned to the imported repository item.</returns>
        /// <exception cref="System.IO.FileNotFoundException">The provided file path does not exist.</exception>
        internal string SetItemFromFile(ListLabel ll, string filePath, string type, string itemId, string parentId, string userImportData = null)
        {
            // Checked first, so nothing is passed to the released COM pointer.
            if (_isDisposed)
                throw new ObjectDisposedException("RepositoryImportUtil");
            if (String.IsNullOrEmpty(filePath)) throw new ArgumentNullException("filePath");
            if (ll == null) throw new ArgumentNullException("ll");
            if (type == null) throw new ArgumentNullException("type");
            // Rejected before an ID is generated or any native call is made. A type of exactly 100
            // characters is accepted.
            if (type.Length > 100)
                throw new ArgumentException("The repository item type is longer than the maximum length.", "type");
            // Checked before an ID is generated, so a missing file never consumes a new ID.
            if (!File.Exists(filePath))
                throw new FileNotFoundException("File for repository import does not exist: " + filePath);

            // Create a new repository item ID if none given.
            if (String.IsNullOrEmpty(itemId)) itemId = LlCore.LlRepositoryGetNewId();

            // The native call gets the COM wrapper pointer, not _repository. If it throws, nothing
            // is recorded in _importedFiles.
            ll.Core.LlRepositoryCreateItemFromFile(_repositoryComWrapper, type, itemId, parentId, filePath, userImportData);
            // Uses the indexer rather than Add, so importing the same path again keeps only the
            // newest ID instead of throwing.
            _importedFiles[Path.GetFullPath(filePath)] = itemId;

            return itemId;
        }

        /// <summary>
        /// Sets a new value for the <c>UIName</c> attribute of the repository item descriptor pointed to by <paramref name="itemId"/>.
        /// </summary>
        /// <param name="itemId">The ID of the repository item to update.</param>
        /// <param name="uiName">The new value for the <c>UIName</c> descriptor attribute to use.</param>
        /// <param name="lcid">Optional parameter;
        /// specifies the user culture identifier for which to set the <c>UIName</c> attribute.
        /// If you pass <c>0</c>, the <c>uiName</c> value will be assigned for any culture.</param>
        public void SetItemUIName(string itemId, string uiName, int lcid = 0)
        {
            if (_isDisposed)
                throw new ObjectDisposedException("RepositoryImportUtil");

            // Load and update the descriptor
            var descriptor = _repository.GetItem(itemId);
            // This is a read-modify-write of the descriptor string. The item must already exist,
            // because GetItem supplies the current descriptor that is parsed, changed for one lcid
            // and serialized again.
            RepositoryItemDescriptor descObject = RepositoryItemDescriptor.LoadFromDescriptorString(descriptor.Descriptor);
            descObject.SetUIName(lcid, uiName);
            descriptor.Descriptor = descObject.SerializeToString();
            // Written back directly through IRepository, not through the COM wrapper.
            _repository.CreateOrUpdateItem(descriptor, null, null);
        }

        /// <inheritdoc/>
        protected virtual void Dispose(bool disposing)
        {
            // The guard makes repeated Dispose calls, and a finalizer run after an explicit
            // Dispose, do nothing. The disposing flag does not change what is released.
            if (!_isDisposed)
            {
                Marshal.Release(_repositoryComWrapper);
                // Zeroed together with the flag, so the stale pointer is never released twice.
                _repositoryComWrapper = IntPtr.Zero;
                _isDisposed = true;
            }
        }

        /// <summary>
        /// Disposes all resources used by this instance of the <see cref="RepositoryImportUtil"/> class.
        /// </summary>
        ~RepositoryImportUtil()
        {
            // Reached only when Dispose() was not called, because Dispose() suppresses
            // finalization.
            Dispose(false);
        }

        /// <summary>
        /// Frees all resources (native and managed code) allocated by this <see cref="RepositoryImportUtil"/>.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
