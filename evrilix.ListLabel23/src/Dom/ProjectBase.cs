using System;
using System.IO;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// Base class for all `<see cref="ListLabel" />`  projects.
	/// </summary>
	public abstract class ProjectBase : DomItem, IDisposable
	{
		/// <summary>
		/// Fixed at construction and passed to every LlProjectOpen call, so one wrapper always
		/// opens the same project type.
		/// </summary>
		LlProject currentProjectType;

		/// <summary>
		/// Ensures Close runs at most once through Dispose or the finalizer.
		/// </summary>
		private bool disposed = false;

		PropertySettings settingsProperty;
		CollectionObjectBases _objectCollection;
		CollectionUserVariables _userVariableCollection;
		CollectionSumVariables _sumVariableCollection;
		CollectionProjectParameters _projectParameterCollection;
		PropertyLayoutBase _layout;
		CollectionRegions _regionCollection;
		CollectionLayers _layerCollection;
		CollectionTemplates _templateCollection;
		CollectionReportParameters _reportParametersCollection;
		CollectionReportParametersFromTemplates _reportParametersFromTemplatesCollection;
		CollectionCollectionVariables _collectionCollectionVariables;

		/// <summary>
		/// Gets a value indicating whether the project has been successfully loaded.
		/// </summary>
		/// <value>`true` if the project is loaded; otherwise, `false`.</value>
		protected bool ProjectLoaded { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="ProjectBase" /> class.
		/// </summary>
		/// <remarks>Do not instantiate this class directly.
		/// Instead use one of the derived classes `<see cref="ProjectList" />`, `<see cref="ProjectLabel" />` or `<see cref="ProjectCard" />`.</remarks>
		protected ProjectBase(ListLabel parentComponent, LlProject projectType) : base(parentComponent, IntPtr.Zero)
		{
			// domHandle starts as IntPtr.Zero, so the collection getters return null until a
			// project is opened.
			currentProjectType = projectType;
		}

		#region Constructor & Destructor stuff

		/// <summary>
		/// Releases all resources used by this <see cref="ProjectBase"/>.
		/// </summary>
		public void Dispose()
		{
			// SuppressFinalize runs after the cleanup, so a disposed project is not closed a
			// second time from the finalizer.
			Dispose(true);
			// Suppress further finalization
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Releases unmanaged resources and performs other cleanup operations before the <see cref="ProjectBase"/> is reclaimed by garbage collection.
		/// </summary>
		~ProjectBase()
		{
			// Runs on the finalizer thread. Close checks Core.Handle before calling the engine,
			// which covers an engine that is already shut down.
			Dispose(false);
		}

		/// <summary>
		/// Disposes of a list and its resources
		/// </summary>
		/// <param name="disposing"></param>
		protected virtual void Dispose(bool disposing)
		{
			if (!disposed)
				Close();
			disposed = true;
		}

		#endregion

		/// <summary>
		/// Closes the current project and retrieves the project from the parent component.
		/// </summary>
		public void GetFromParent()
		{
			// Close releases any project this wrapper opened before it adopts the parent's current
			// project. ProjectLoaded stays false afterwards, so Save does nothing and Close will
			// not call LlProjectClose for the adopted project.
			Close();
			domHandle = internalParentComponent.Core.LlDomGetProject();
		}

		/// <summary>
		/// Carries the streams from the stream overload of Open to the virtual Open that performs
		/// the engine call. Close clears it.
		/// </summary>
		private StreamPropertyCache StreamPropertyCache { get; set; }

		/// <summary>
		/// Opens a project from the specified `System.IO.Stream`.
		/// </summary>
		/// <param name="projectStream">Stream for the project.</param>
		public void Open(System.IO.Stream projectStream)
		{
			Open(projectStream, null);
		}

		/// <summary>
		/// Opens a project from the specified `System.IO.Stream`.
		/// </summary>
		/// <param name="projectStream">Stream for the project.</param>
		/// <param name="printerSettingsStream">Stream for the printer's settings.</param>
		public void Open(System.IO.Stream projectStream, System.IO.Stream printerSettingsStream)
		{
            // 0 means no extra DOM settings flags.
            Open(projectStream, printerSettingsStream, LlDomSettings.None);
		}

		/// <summary>
		/// Retrieves the currently active `<see cref="DomItem" />`.
		/// </summary>
		/// <param name="level">Level of the item to be returned</param>
		public DomItem CurrentObject(LlDomCurrentObjectLevel level)
		{
			// Returns null when the engine call throws a ListLabelException, when no item matches,
			// and for any level other than Object or ContainerItem. It needs an open project,
			// because Objects is null while domHandle is zero.
			DomItem currentItem = null;
			System.IntPtr handle = IntPtr.Zero;
			try
			{
				handle = internalParentComponent.Core.LlDomGetCurrentObject(level);
			}
			catch (ListLabelException)
			{
				return null;
			}

			switch (level)
			{
				case LlDomCurrentObjectLevel.Object:
					// Matches by handle identity against the cached Objects collection.
					foreach (ObjectBase item in Objects)
					{
						if (item.Handle == handle)
						{
							currentItem = item;
							// This break only leaves the foreach. The break after the loop leaves
							// the switch.
							break;
						}
					}
					break;
				case LlDomCurrentObjectLevel.ContainerItem:
					// Only sub-items of top-level report containers are searched, and the first
					// handle match is returned directly.
					foreach (ObjectBase item in Objects)
					{
						if (item is ObjectReportContainer)
						{
							foreach (SubItemBase subItem in ((item as ObjectReportContainer).SubItems))
							{
								if (subItem.Handle == handle)
								{
									return subItem;
								}
							}
						}
					} break;
			}
			return currentItem;
		}

        /// <summary>
        /// Opens a project from the specified Stream.
        /// </summary>
        /// <param name="projectStream">Stream for the project.</param>
        /// <param name="printerSettingsStream">Stream for the printer's settings.</param>
        public void Open(System.IO.Stream projectStream, System.IO.Stream printerSettingsStream, LlDomSettings domSettings)
        {
            Close();
            this.StreamPropertyCache = new StreamPropertyCache()
            {
                ProjectStream = projectStream,
                PrinterSettingsStream = printerSettingsStream
            };
            // Passes an empty file name, and always uses OpenOrCreate with ReadWrite. Only the
            // caller's domSettings vary.
            this.Open(String.Empty,
                      LlDomFileMode.OpenOrCreate,
                      LlDomAccessMode.ReadWrite,
                      domSettings);
        }

        /// <summary>
        /// Opens a project (DOM side)
        /// </summary>
        /// <param name="projectFile">.LL file name</param>
        /// <param name="fileMode">file mode (create, read, overwrite...)</param>
        public void Open(string projectFile, LlDomFileMode fileMode)
		{
            Open(projectFile, fileMode, LlDomAccessMode.ReadWrite, false);
		}

		/// <summary>
		/// Opens a project (DOM side)
		/// </summary>
		/// <param name="projectFile">.LL file name</param>
		/// <param name="fileMode">file mode (create, read, overwrite...)</param>
        /// <param name="accessMode">access mode (read/write/...)</param>
		public void Open(string projectFile, LlDomFileMode fileMode, LlDomAccessMode accessMode)
		{
			Open(projectFile, fileMode, accessMode, false);
		}

		/// <summary>
		/// Opens a project (DOM side)
		/// </summary>
		/// <param name="projectFile">.LL file name.</param>
		/// <param name="fileMode">file mode (create, read, overwrite...)</param>
        /// <param name="accessMode">access mode (read/write/...)</param>
        /// <param name="ignoreErrors">`true`to ignore errors; otherwise `false`.</param>
        public void Open(string projectFile, LlDomFileMode fileMode, LlDomAccessMode accessMode, bool ignoreErrors)
        {
            // true maps to the IgnoreErrors flag, false to no flags.
            Open(projectFile, fileMode, accessMode, ignoreErrors ? LlDomSettings.IgnoreErrors : LlDomSettings.None);
        }

		/// <summary>
		/// Opens a project (DOM side).
		/// </summary>
		/// <param name="projectFile">.LL file name</param>
		/// <param name="fileMode">file mode (create, read, overwrite...)</param>
        /// <param name="accessMode">access mode (read/write/...)</param>
		/// <param name="settings">`[(DOM:LlDomSettings)]`Detailed settings for list, label or card objects</param>
		public virtual void Open(string projectFile, LlDomFileMode fileMode, LlDomAccessMode accessMode, LlDomSettings settings)
		{
			// Closing first resets domHandle and ProjectLoaded. If the open below throws, the
			// wrapper is left closed with ProjectLoaded false.
			Close();
            // A cached stream pair selects the stream overload. Otherwise projectFile is opened.
            if (StreamPropertyCache == null)
            {
                // File mode, access mode and settings are combined into one int with bitwise OR.
                internalParentComponent.Core.LlProjectOpen(currentProjectType, projectFile, (int)fileMode | (int)accessMode | (int)settings);
            }
            else
            {
                internalParentComponent.Core.LlProjectOpen(currentProjectType, StreamPropertyCache.ProjectStream, StreamPropertyCache.PrinterSettingsStream, (int)fileMode | (int)accessMode | (int)settings);
            }
            // The DOM handle is fetched only after a successful open. ProjectLoaded is set last,
            // so it is true only once both calls have succeeded.
            domHandle = internalParentComponent.Core.LlDomGetProject();
			ProjectLoaded = true;
		}

		/// <summary>
		/// Saves the project to disk using its current file name.
		/// </summary>
		public void Save()
		{
			// Does nothing when no project was opened through Open, including a project adopted
			// through GetFromParent.
			if (ProjectLoaded)
				internalParentComponent.Core.LlProjectSave("");
		}

		/// <summary>
		/// Saves the project to disk.
		/// </summary>
		/// <param name="projectFile">File name and path where the project should be saved.</param>
		public void Save(string projectFile)
		{
			if (ProjectLoaded)
				internalParentComponent.Core.LlProjectSave(projectFile);
		}

        /// <summary>
        /// Closes the DOM-related resources acquired when opening a project.
		/// 
		/// __Note__: During program shutdown, in some cases, this causes errors (when the engine has already been shut
		/// down).
        /// </summary>
        public virtual void Close()
		{
			// Cleared unconditionally, so the lazy getters return null after Close even when
			// nothing was loaded.
			domHandle = IntPtr.Zero;
			ResetInformation();
			if (ProjectLoaded)
			{
				// Skips the engine call when the core handle is no longer positive, as during
				// shutdown. The local state is still reset.
				if (internalParentComponent.Core.Handle > 0)
					internalParentComponent.Core.LlProjectClose();
				StreamPropertyCache = null;
				ProjectLoaded = false;
			}
		}

		/// <summary>
		/// Sets whether redraw notifications should be sent
		/// </summary>
		public string DesignerRedraw
		{
			set
			{
				// Write-only. A ListLabelException is swallowed, so setting this where the
				// property is unavailable has no effect.
				try
				{
					SetProperty("DesignerRedraw", value);
				}
                // ReSharper disable once EmptyGeneralCatchClause
                catch (ListLabelException) { }
			}
		}

		/// <summary>
		/// Gets a collection of runtime settings.
		/// </summary>
		public PropertySettings Settings
		{
			get
			{
				// Null while no project handle exists. Once built, the wrapper is kept until
				// ResetInformation.
				if (domHandle == IntPtr.Zero)
					return null;
				if (settingsProperty == null)
					settingsProperty = new PropertySettings(GetObject("Settings", true));
				return settingsProperty;
			}
		}

		/// <summary>
		/// Gets a collection of objects in the report.
		/// </summary>
		public CollectionObjectBases Objects
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				// Collections are built once and initialised before they are returned. After
				// objects are added or deleted elsewhere, ResetInformation is needed to see the
				// changes.
				if (_objectCollection == null)
				{
					_objectCollection = new CollectionObjectBases(GetObject("Objects", true));
					_objectCollection.InitializeList();
				}
				return _objectCollection;
			}
		}

		/// <summary>
		/// Gets a collection of user variables of the report.
		/// </summary>
		public CollectionUserVariables UserVariables
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				if (_userVariableCollection == null)
				{
					_userVariableCollection = new CollectionUserVariables(GetObject("UserVars", true));
					_userVariableCollection.InitializeList();
				}
				return _userVariableCollection;
			}
		}

		/// <summary>
		/// Gets a collection of sum variables of the report.
		/// </summary>
		public CollectionSumVariables SumVariables
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				if (_sumVariableCollection == null)
				{
					_sumVariableCollection = new CollectionSumVariables(GetObject("SumVars", true));
					_sumVariableCollection.InitializeList();
				}
				return _sumVariableCollection;
			}
		}

		/// <summary>
		/// Gets a collection of project parameters.
		/// </summary>
		public CollectionProjectParameters ProjectParameters
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				if (_projectParameterCollection == null)
				{
					_projectParameterCollection = new CollectionProjectParameters(GetObject("ProjectParameters", true));
					_projectParameterCollection.InitializeList();
				}
				return _projectParameterCollection;
			}
		}

		/// <summary>
		/// Gets a `<see cref="PropertyLayoutBase" />` which indicates the layout base type to be used in the project.
		/// </summary>
		public PropertyLayoutBase Layout
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				if (_layout == null)
					_layout = new PropertyLayoutBase(GetObject("Layout", true));
				return _layout;
			}
		}

		/// <summary>
		/// Gets the `<see cref="PropertyReportSections" />` settings that are in effect. 
		/// 
        /// See topic `List&amp;Label® Core API` &raquo; `ReportSections` property &raquo; `ReportSections` in help file for details. 
		/// </summary>
		/// <value>
		/// The report sections.
		/// </value>
		public PropertyReportSections ReportSections
		{
			get
			{
				// Not cached and not checked against domHandle. A new wrapper is built on every
				// access.
				return new PropertyReportSections(GetObject("ReportSections", true));
			}
		}

		/// <summary>
		/// Resets all cached information to get updated values, e.g. after adding or deleting objects, variables, etc.
		/// </summary>
		public virtual void ResetInformation()
		{
			// Drops the cached wrappers so the next getter access rebuilds them from the current
			// DOM.
			settingsProperty = null;
			_objectCollection = null;
			_userVariableCollection = null;
			_sumVariableCollection = null;
			_projectParameterCollection = null;
			_regionCollection = null;
			_layerCollection = null;
			_templateCollection = null;
			_reportParametersCollection = null;
			_reportParametersFromTemplatesCollection = null;
			_collectionCollectionVariables = null;
            _layout = null;
		}

		/// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `UserData` property &raquo; `UserData` in help file for details.
		/// </summary>
		public string UserData
		{
			get
			{
				// The getter returns null without a project handle. The setter makes no such
				// check.
				if (domHandle == IntPtr.Zero)
					return null;
				return GetProperty("UserData");
			}
			set
			{
				SetProperty("UserData", value);
			}
		}

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `PageRanges` property &raquo; `PageRanges` in help file for details.
        /// </summary>
        public string PageRanges
		{
			get
			{
				// Any ListLabelException on read yields an empty string. The setter is unguarded.
				// IssueRanges behaves the same way.
				try
				{
					return GetProperty("PageRanges");
				}
                catch (ListLabelException)
                {
                    return "";
				}
			}
			set
			{
				SetProperty("PageRanges", value);
			}
		}

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `IssueRanges` property &raquo; `IssueRanges` in help file for details.
        /// </summary>
        public string IssueRanges
		{
			get
			{
				try
				{
					return GetProperty("IssueRanges");
				}
                catch (ListLabelException)
                {
                    return "";
				}
			}
			set
			{
				SetProperty("IssueRanges", value);
			}
		}

		/// <summary>
		/// Gets or sets the condition that any data record has to fulfill to be considered of the report.
		/// 
        /// See topic `List&amp;Label® Core API` &raquo; `Filter` property &raquo; `Filter` in help file for details. 
		/// </summary>
		public string Filter
		{
			get
			{
				return GetProperty("Filter");
			}
			set
			{
				SetProperty("Filter", value);
			}
		}

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `Changed` property &raquo; `Changed` in help file for details.
        /// </summary>
		[System.ComponentModel.Browsable(false)]
		public string Changed
		{
			get
			{
				// Returns null when the DOM has no Changed property, instead of throwing.
				if (PropertyExists("Changed"))
					return GetProperty("Changed");
				return null;
			}
		}

		/// <summary>
		/// Gets the regions defined in the project.
		/// </summary>
		/// <remarks>You will find more information in the topic Working with Regions.</remarks>
		public CollectionRegions Regions
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				if (_regionCollection == null)
				{
					_regionCollection = new CollectionRegions(GetObject("Regions", true));
					_regionCollection.InitializeList();
				}
				return _regionCollection;
			}
		}

		/// <summary>
		/// Gets the layers defined in the project.
		/// </summary>
		/// <remarks>You will find more information in the topic Working with Multi-Layer Reports.</remarks>
		public CollectionLayers Layers
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				if (_layerCollection == null)
				{
					_layerCollection = new CollectionLayers(GetObject("Layers", true));
					_layerCollection.InitializeList();
				}
				return _layerCollection;
			}
		}

		/// <summary>
		/// Gets the project templates.
		/// </summary>
		/// <remarks>You will find more information in the topic Working with Project Templates.</remarks>
		public CollectionTemplates ProjectTemplates
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				if (_templateCollection == null)
				{
					_templateCollection = new CollectionTemplates(GetObject("ProjectTemplates", true));
					_templateCollection.InitializeList();
				}
				return _templateCollection;
			}
		}

		/// <summary>
		/// Gets the report parameters defined in the project.
		/// </summary>
		/// <remarks>You will find more information in the topic Working with Report Parameters.</remarks>
		public CollectionReportParameters ReportParameters
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				if (_reportParametersCollection == null)
				{
					_reportParametersCollection = new CollectionReportParameters(GetObject("ReportParameters", true));
					_reportParametersCollection.InitializeList();
				}
				return _reportParametersCollection;
			}
		}

		/// <summary>
		/// Gets the report parameters defined in the templates.  
		/// </summary>
		/// <remarks>You will find more information in the topic Working with Report Parameters.</remarks>
		public CollectionReportParametersFromTemplates ReportParametersFromTemplates
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				if (_reportParametersFromTemplatesCollection == null)
				{
					_reportParametersFromTemplatesCollection = new CollectionReportParametersFromTemplates(GetObject("ReportParametersFromTemplates", true));
					_reportParametersFromTemplatesCollection.InitializeList();
				}
				return _reportParametersFromTemplatesCollection;
			}
		}

		/// <summary>
		/// Gets the list of dynamically created collection variables.
		/// </summary>
		public CollectionCollectionVariables CollectionVariables
		{
			get
			{
				if (domHandle == IntPtr.Zero)
					return null;
				if (_collectionCollectionVariables == null)
				{
					_collectionCollectionVariables = new CollectionCollectionVariables(GetObject("CollectionVariables", true));
					_collectionCollectionVariables.InitializeList();
				}
				return _collectionCollectionVariables;
			}
		}
	}

	/// <summary>
	/// Type to represent the "List" project.
	/// </summary>
	public class ProjectList : ProjectBase
	{
		/// <summary>
		/// Use method GetFromParent from ListLabel to get instance.
		/// </summary>
		public ProjectList(ListLabel parentComponent) : base(parentComponent, LlProject.List) { }

		#region Open and Close

		/// <summary>
		/// Opens a project (DOM side)
		/// </summary>
		/// <param name="projectFile">.LL file name</param>
		/// <param name="fileMode">file mode (create, read, overwrite...)</param>
		/// <param name="accessMode">access mode (read/write/...)</param>
		/// <param name="settings">(DOM: LlDomSettings) Detailed settings for list, label or card objects</param>
		public override void Open(string projectFile, LlDomFileMode fileMode, LlDomAccessMode accessMode, LlDomSettings settings)
		{
            Close();
            // Three job-parameter options are switched on before the base open. Close switches
            // them off again.
            internalParentComponent.Core.LlSetOption(LlOption.ReportParameterJobParameter, 1);
            internalParentComponent.Core.LlSetOption(LlOption.ExpandableRegionsJobParameter, 1);
            internalParentComponent.Core.LlSetOption(LlOption.InteractiveSortingJobParameter, 1);
            base.Open(projectFile, fileMode, accessMode, settings);
		}

		/// <summary>
		/// Closes the DOM-related resources acquired when opening a project.
		/// 
		/// __Note__: During program shutdown, in some cases, this causes errors (when the engine has already been shut
		/// down).
		/// </summary>
		public override void Close()
		{
			// Reset the options only while a project is loaded and the engine is alive. This must
			// come before base.Close, because base.Close clears ProjectLoaded.
			if (ProjectLoaded && internalParentComponent.Core.Handle > 0)
			{
                internalParentComponent.Core.LlSetOption(LlOption.ReportParameterJobParameter, 0);
                internalParentComponent.Core.LlSetOption(LlOption.ExpandableRegionsJobParameter, 0);
                internalParentComponent.Core.LlSetOption(LlOption.InteractiveSortingJobParameter, 0);
            }
			base.Close();
		}
		#endregion
	}

	/// <summary>
	/// Type to represent the "Table of Contents" project.
	/// </summary>
	public class ProjectTableOfContents : ProjectBase
	{
		/// <summary>
		/// Use method GetFromParent from ListLabel to get instance.
		/// </summary>
		public ProjectTableOfContents(ListLabel parentComponent) : base(parentComponent, LlProject.TableOfContents) { }
	}

	/// <summary>
	/// Type to represent the "Index" project.
	/// </summary>
	public class ProjectIndex : ProjectBase
	{
		/// <summary>
		/// Use method GetFromParent from ListLabel to get instance.
		/// </summary>
		public ProjectIndex(ListLabel parentComponent) : base(parentComponent, LlProject.Index) { }
	}

	/// <summary>
	/// Type to represent the "Reverse Side" project.
	/// </summary>
	public class ProjectReverseSide : ProjectBase
	{
		/// <summary>
		/// Use method GetFromParent from ListLabel to get instance.
		/// </summary>
		public ProjectReverseSide(ListLabel parentComponent) : base(parentComponent, LlProject.ReverseSide) { }
	}

	/// <summary>
	/// Type to represent the "Labels" project.
	/// </summary>
	public class ProjectLabel : ProjectBase
	{
		/// <summary>
		/// Use method GetFromParent from ListLabel to get instance.
		/// </summary>
		public ProjectLabel(ListLabel parentComponent) : base(parentComponent, LlProject.Label) { }
	}

	/// <summary>
	/// Type to represent the "Cards" project.
	/// </summary>
	public class ProjectCard : ProjectBase
	{
		/// <summary>
		/// Use method GetFromParent from ListLabel to get instance.
		/// </summary>
		public ProjectCard(ListLabel parentComponent) : base(parentComponent, LlProject.Card) { }
	}
}
