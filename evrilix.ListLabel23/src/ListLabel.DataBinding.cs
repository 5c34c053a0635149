using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Data.Odbc;
using System.Data.OleDb;
using System.Drawing.Design;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Xml.XPath;
using System.Threading;

using evrilix.ListLabel23;
using evrilix.ListLabel23.DesignerExtensions;
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23
{
	/// <summary>
	/// The main component used for printing, designing and exporting.
	/// </summary>
	public partial class ListLabel : Component,
		IDesignerFunctionEnumeration, // For inplace design.
		IDesignerObjectEnumeration    // For inplace design.
	{
		/// <summary>
		/// LL category attribute.
		/// </summary>
		[ComVisible(false)]
		protected sealed class LlCategoryAttribute : CategoryAttribute
		{
			/// <summary>
			/// Creates a new <see cref="LlCategoryAttribute"/> instance.
			/// </summary>
			/// <param name="category">Category name.</param>
			public LlCategoryAttribute(String category)
				: base(category)
			{ }

			/// <summary>
			/// Translates the categories.
			/// </summary>
			/// <param name="value">Key name of the standard category.</param>
			/// <returns>Translated name of the category.</returns>
			protected override string GetLocalizedString(string value)
			{
				// Only German UI cultures get translated names; returning null for every other
				// culture or unknown key leaves the category name to the base attribute.
				if (Thread.CurrentThread.CurrentUICulture.ThreeLetterWindowsLanguageName == "DEU")
					switch (value)
					{
						case CategoryPrintDesign:
							return "Print & Design Methoden";
						case CategoryDesigner:
							// The designer category keeps its key text unchanged in German.
							return CategoryDesigner;
						case CategoryPreview:
							return "Vorschau";
						case CategoryPrint:
							return "Druck";
						case CategoryRepres:
							return "Ersetzungscodes";
						case CategoryConfigurations:
							return "Konfigurationen";
						case CategoryData:
							return "Daten";
					}
				return null;
			}
		}

		/// <summary>
		/// Signals that a drilldown job has finished.
		/// </summary>
		internal delegate void DrillDownJobFinishedDelegate(int jobId);

		// Mask selecting the basic project type bits.

		// Dictionary to save the Dialog Core
		static readonly object _lockForNativeFunctionAggregateCache = new object();
		/// <summary>
		/// Shared by all instances, keyed by int.
		/// </summary>
		static Dictionary<int, ListLabelDrilldownWorker> drillDownWorker = new Dictionary<int,
			ListLabelDrilldownWorker>();

		#region databound mode properties

		/// <summary>
		/// List &amp; Label project type, for the databound mode.
		/// </summary>
		[DefaultValue(LlProject.List)]
		[Description("List & Label project type, for the databound mode.")]
		[LlCategory("Data")]
		public LlProject AutoProjectType
		{
			get { return m_AutoProjectType; }
			set
			{
				m_AutoProjectType = value;
				// Setting FileAlsoNew on the project type only ever turns AutoFileAlsoNew on;
				// clearing the flag later leaves the property as it was.
				if ((m_AutoProjectType & LlProject.FileAlsoNew) == LlProject.FileAlsoNew)
					AutoFileAlsoNew = true;

				// Keeps only the low four bits as the base type; a value whose base is Label, Card
				// or List collapses to that plain member, which drops FileAlsoNew and other flag
				// bits from the stored value. AutoFileAlsoNew has already been set above, so the
				// FileAlsoNew request survives only there.
				int baseType = (int)m_AutoProjectType & (int)ProjectTypeMask;
				if (baseType == (int)LlProject.Label)
					m_AutoProjectType = LlProject.Label;
				else if (baseType == (int)LlProject.Card)
					m_AutoProjectType = LlProject.Card;
				else if (baseType == (int)LlProject.List)
					m_AutoProjectType = LlProject.List;

				// Tested against the incoming value, not the field, because the collapse above has
				// already cleared this flag from m_AutoProjectType; without this step
				// NoNameInTitle could never be kept.
				if ((value & LlProject.NoNameInTitle) == LlProject.NoNameInTitle)
					m_AutoProjectType |= LlProject.NoNameInTitle;
			}
		}

		/// <summary>
		/// Determines if it is allowed to create a new project file in databound mode.
		/// </summary>
		[DefaultValue(true)]
		[Description("Determines if it is allowed to create a new project file in databound mode.")]
		[LlCategory("Data")]
		public bool AutoFileAlsoNew
		{
			get { return m_AutoFileAlsoNew; }
			set { m_AutoFileAlsoNew = value; }
		}

		/// <summary>
		/// Determines if the print-options dialog should be displayed in databound mode.
		/// </summary>
		[DefaultValue(true)]
		[Description("Determines if the the print-options dialog should be displayed in databound mode.")]
		[LlCategory("Data")]
		public bool AutoShowPrintOptions
		{
			get { return m_AutoShowPrintOptions; }
			set { m_AutoShowPrintOptions = value; }
		}

		/// <summary>
		/// Determines if a file selection dialog should be displayed in databound mode.
		/// </summary>
		[DefaultValue(true)]
		[Description("Determines if a file selection dialog should be displayed in databound mode.")]
		[LlCategory("Data")]
		public bool AutoShowSelectFile
		{
			get { return m_AutoShowSelectFile; }
			set { m_AutoShowSelectFile = value; }
		}

		internal string LastInplaceDesignerProjectFile { get; set; }

		internal string LastInplaceDesignerPrinterSettingsFile { get; set; }

		/// <summary>
		/// Gets the last used project file.
		/// </summary>
		[Browsable(false)]
		public string LastProjectFile
		{
			get { return m_sLastProjectFile; }
			internal set { m_sLastProjectFile = value; }
		}

		#endregion

		#region data binding

		/// <summary>
		/// Sets data source and data member in one call.
		/// </summary>
		public virtual void SetDataBinding(object dataSource, string dataMember)
		{
			DataSource = dataSource;
			DataMember = dataMember;
		}

		/// <summary>
		/// Sets the data source.
		/// </summary>
		public virtual void SetDataBinding(object dataSource)
		{
			SetDataBinding(dataSource, "");
		}

		protected virtual void AutoDesign(string designerTitle, LlProject projectType, string projectFile, bool showFileSelect)
		{
			if (AutoFileAlsoNew)
				projectType |= LlProject.FileAlsoNew;

			Fields.Clear();
			UpdateLLXBase(true);

			try
			{
				IDataProvider provider = GetDataProvider();
				if (VerifyProjectType(projectType, LlProject.List))
				{
					DesignFromRelationalDataSource(provider, designerTitle, projectType, projectFile, showFileSelect);
					// The data structure is only cleaned up after a modal design; an inplace
					// designer window or the web designer still needs it after this call returns.
					if (InplaceDesignerHandle == IntPtr.Zero && !WebDesignerMode)
						CleanUpDataStructure();
				}
				else
				{
					DesignLabelFromRelationalDataSource(provider, designerTitle, projectType, projectFile, showFileSelect);
				}
			}
			catch (Exception ex)
			{
				LoggingHelper.LogExceptionDetails(ex, Logger);
				throw;
			}
			finally
			{
				// Runs on success and on failure, so the engine print job is always ended even
				// when design throws.
				Core.LlPrintEnd();
				if (InplaceDesignerHandle == IntPtr.Zero)
					RemoveLLXBase(true);
			}
		}

		/// <summary>
		/// Unlike AutoDesign this neither clears Fields, adds FileAlsoNew, logs nor ends the print
		/// job; callers relying on those steps must do them themselves.
		/// </summary>
		protected virtual void WebDesignerDesign(string designerTitle, LlProject projectType, string projectFile, bool showFileSelect)
		{
			IDataProvider provider = GetDataProvider();
			if (VerifyProjectType(projectType, LlProject.List))
			{
				DesignFromRelationalDataSource(provider, designerTitle, projectType, projectFile, showFileSelect);
				return;
			}
			DesignLabelFromRelationalDataSource(provider, designerTitle, projectType, projectFile, showFileSelect);
		}

		/// <summary>
		/// Gets or sets whether the component is used by the web designer.
		/// </summary>
		[Browsable(false)]
		[DefaultValue(false)]
		public bool WebDesignerMode { get; set; }

		/// <summary>
		/// Returns the data provider for the current data source.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public IDataProvider GetDataProvider()
		{
			// An explicitly assigned provider always wins over DataSource, whatever its type.
			if (_dataProvider != null)
				return _dataProvider;

			// Binding mode zero means no data binding, so no provider is built even when a source
			// is set.
			if (DataSource == null || DataBindingMode == DataBindingMode.None)
				return null;

			if (DataSource is IDataProvider)
				return DataSource as IDataProvider;

			// A connection of any other IDbConnection type matches none of these branches and
			// falls through to the later checks, ending in null unless it also implements one of
			// the later interfaces.
			if (DataSource is IDbConnection)
			{
				if (DataSource is SqlConnection)
					return new SqlConnectionDataProvider(DataSource as SqlConnection);
				// Matched by type name so no reference to an Oracle client assembly is needed;
				// only the connection string is passed, not the connection object.
				if (DataSource.GetType().Name == "OracleConnection")
					return new OracleConnectionDataProvider((DataSource as IDbConnection).ConnectionString);
				if (DataSource is OleDbConnection)
					return new OleDbConnectionDataProvider(DataSource as OleDbConnection);
				if (DataSource is OdbcConnection)
					return new OdbcConnectionDataProvider(DataSource as OdbcConnection);
			}

			if (DataSource is DataSet)
				return new DataViewManagerDataProvider(new DataViewManager(DataSource as DataSet));

			if (DataSource is DataViewManager)
				return new DataViewManagerDataProvider(DataSource as DataViewManager);

			if (DataSource is DataTable)
			{
				DataTable table = DataSource as DataTable;
				// The mode test is always true here because mode zero returned earlier; an unnamed
				// table is therefore always rejected.
				if (string.IsNullOrEmpty(table.TableName) && DataBindingMode != DataBindingMode.None)
					throw new LL_BadDatabaseStructure_Exception("The passed DataTable or DataView object does not have its TableName property assigned. Make sure to assign a TableName to all used DataTable or DataView objects.");
				return new SingleTableDataProvider(new DataViewWrapper(table.DefaultView));
			}

			if (DataSource is DataView)
			{
				DataView view = DataSource as DataView;
				if (string.IsNullOrEmpty(view.Table.TableName) && DataBindingMode != DataBindingMode.None)
					throw new LL_BadDatabaseStructure_Exception("The passed DataTable or DataView object does not have its TableName property assigned. Make sure to assign a TableName to all used DataTable or DataView objects.");
				return new SingleTableDataProvider(new DataViewWrapper(view));
			}

			if (DataSource is IDbCommand)
			{
				// With no DataMember the command is registered under the fixed name "Command";
				// otherwise DataMember names it.
				if (string.IsNullOrEmpty(DataMember))
				{
					DbCommandSetDataProvider commandProvider = new DbCommandSetDataProvider();
					commandProvider.AddCommand(DataSource as IDbCommand, "Command");
					return commandProvider;
				}
				DbCommandSetDataProvider namedCommandProvider = new DbCommandSetDataProvider();
				namedCommandProvider.AddCommand(DataSource as IDbCommand, DataMember);
				return namedCommandProvider;
			}

			if (DataSource is ITable)
				return new SingleTableDataProvider(DataSource as ITable);

			if (DataSource is IXPathNavigable)
				return new XmlDataProvider(DataSource as IXPathNavigable);

			// Readers are checked before IEnumerable because a data reader is usually enumerable
			// too; they deliberately get no provider here.
			if (DataSource is IDataReader)
				return null;

			// Generic catch-all for object collections, so it must stay after every more specific
			// check above; DataSet, DataTable and DataView would otherwise be caught here as
			// IListSource or IEnumerable.
			if (DataSource is IEnumerable || DataSource is IListSource || DataSource is BindingSource)
				return new ObjectDataProvider(DataSource);

			return null;
		}

		/// <summary>
		/// Obsolete switch for the delayed data binding mode.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Obsolete("The new data binding mode property will be removed in one of the coming versions. Please convert your projects to use the data binding mode enumaration. If you're setting this property to true or this warning is triggered for the designer generated code, simply remove the call.")]
		public bool NewDataBindingMode
		{
			// Any mode numbered two or higher counts as the delayed mode.
			get { return DataBindingMode >= DataBindingMode.Eager; }
			// Setting false leaves the current mode unchanged; there is no way back to immediate
			// binding through this property.
			set { DataBindingMode = value ? DataBindingMode.DelayLoad : DataBindingMode; }
		}

		protected virtual void AutoPrint(LlProject projectType, string projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IntPtr windowHandle, string dialogTitle, bool showPrintOptions, string tempPath)
		{
			// NoNameInTitle is removed before printing, so only the designer path sees it.
			if ((projectType & LlProject.NoNameInTitle) == LlProject.NoNameInTitle)
				projectType &= ~LlProject.NoNameInTitle;

			// When job options exist on the core they override every passed-in setting except
			// window handle, dialog title and temp path; callers' arguments are then ignored for
			// these five values.
			if (Core.Options != null)
			{
				projectFile = Core.Options.ProjectFile;
				showFileSelect = Core.Options.ShowFileSelect;
				showPrintOptions = Core.Options.ShowPrintOptions;
				printMode = Core.Options.Destination;
				boxType = Core.Options.BoxType;
			}

			UpdateLLXBase(true);
			try
			{
				IDataProvider provider = GetDataProvider();
				if (VerifyProjectType(projectType, LlProject.List))
				{
					// Mode two and above use the delay-load print path; lower non-zero modes use
					// the immediate one.
					if (DataBindingMode >= DataBindingMode.Eager)
						PrintReportFromRelationalDataSourceNewMode(provider, projectFile, showFileSelect, printMode, boxType, windowHandle, dialogTitle, showPrintOptions, tempPath);
					else
						PrintReportFromRelationalDataSource(provider, projectFile, showFileSelect, printMode, boxType, windowHandle, dialogTitle, showPrintOptions, tempPath);
					// Cleanup runs only for list projects and only after a successful print; on an
					// exception the finally block ends the job but the structure is left in place.
					CleanUpDataStructure();
				}
				else
				{
					PrintLabelFromRelationalDataSource(provider, projectFile, showFileSelect, printMode, boxType, windowHandle, dialogTitle, showPrintOptions, tempPath, projectType);
				}
			}
			catch (Exception ex)
			{
				LoggingHelper.LogExceptionDetails(ex, Logger);
				throw;
			}
			finally
			{
				Core.LlPrintEnd();
				RemoveLLXBase(true);
			}
		}

		/// <summary>
		/// Defines a field or variable with a default value matching the given type.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void DefineSchemaElement(string name, Type dataType, bool asFields)
		{
			// Default values only give the designer a typed sample; DateTime.Now means each call
			// yields a different date value.
			object defaultValue;
			if (dataType == typeof(DateTime))
				defaultValue = DateTime.Now;
			else if (dataType == typeof(bool))
				defaultValue = false;
			else if (dataType == typeof(short) || dataType == typeof(int) || dataType == typeof(long))
				defaultValue = 0;
			else if (dataType == typeof(float) || dataType == typeof(double) || dataType == typeof(decimal))
				defaultValue = 0d;
			else
				defaultValue = string.Empty;

			if (asFields)
			{
				Fields.Add(name, defaultValue);
				return;
			}
			Variables.Add(name, defaultValue);
		}

		#endregion

		#region designer enumerations

		/// <summary>
		/// Hands out one function per call whatever size asks for, and always returns zero; count
		/// zero marks the end. The enumerator is reset at the end so the next call starts again
		/// from the first function.
		/// </summary>
		int IDesignerFunctionEnumeration.Next(int size, out object functions, out int count)
		{
			if (m_DesignerFunctionEnumerator == null)
				m_DesignerFunctionEnumerator = DesignerFunctions.GetEnumerator();

			if (m_DesignerFunctionEnumerator.MoveNext())
			{
				functions = m_DesignerFunctionEnumerator.Current;
				count = 1;
			}
			else
			{
				functions = null;
				count = 0;
				m_DesignerFunctionEnumerator = null;
			}
			return 0;
		}

		int IDesignerFunctionEnumeration.Reset()
		{
			m_DesignerFunctionEnumerator = null;
			return 0;
		}

		int IDesignerFunctionEnumeration.Skip(int value)
		{
			return unchecked((int)0x80004001); // E_NOTIMPL, as DesignerObject answers
		}

		IDesignerFunctionEnumeration IDesignerFunctionEnumeration.Clone()
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// Same one-item protocol as the function enumeration, but each object is handed out as a
		/// clone rather than the stored instance.
		/// </summary>
		int IDesignerObjectEnumeration.Next(int size, out object functions, out int count)
		{
			if (m_DesignerObjectEnumerator == null)
				m_DesignerObjectEnumerator = DesignerObjects.GetEnumerator();

			if (m_DesignerObjectEnumerator.MoveNext())
			{
				((IDesignerObject)m_DesignerObjectEnumerator.Current).Clone(out functions);
				count = 1;
			}
			else
			{
				functions = null;
				count = 0;
				m_DesignerObjectEnumerator = null;
			}
			return 0;
		}

		int IDesignerObjectEnumeration.Reset()
		{
			m_DesignerObjectEnumerator = null;
			return 0;
		}

		#endregion

		#region cores per thread

		/// <summary>
		/// Returns the core bound to the thread; with defaultIfNotAvailable an unbound thread gets
		/// the internal core instead of null.
		/// </summary>
		internal LlCore GetCoreFromThreadId(int threadId, bool defaultIfNotAvailable)
		{
			lock (_lockForCoreList)
			{
				LlCore core;
				if (CorePerThread.TryGetValue(threadId, out core))
					return core;
				if (defaultIfNotAvailable)
					return InternalCore(false);
				return null;
			}
		}

		internal void SetCoreForThreadId(int threadId, LlCore core)
		{
			lock (_lockForCoreList)
			{
				// A null core unbinds the thread rather than storing a null entry, so TryGetValue
				// never yields null.
				if (core != null)
				{
					CorePerThread[threadId] = core;
					return;
				}
				CorePerThread.Remove(threadId);
			}
		}

		internal void DisposeCoreFromThreadId(int threadId)
		{
			lock (_lockForCoreList)
			{
				// The indexer throws KeyNotFoundException when the thread has no core; callers
				// must only pass bound thread ids. The entry is removed before disposal so no
				// lookup can return a disposed core.
				LlCore core = CorePerThread[threadId];
				CorePerThread.Remove(threadId);
				core.Dispose();
			}
		}

		#endregion
	} // class ListLabel

	/// <summary>
	/// Stores the job options relevant for printing.
	/// </summary>
	internal class PrintJobOptions
	{
		/// <summary>
		/// The filename (and optionally path) of the save-file (.lst/.lbl) for this print job.
		/// </summary>
		public string ProjectFile { get; set; }

		/// <summary>
		/// Specifies whether the file select dialog is to be displayed.
		/// </summary>
		public bool ShowFileSelect { get; set; }

		/// <summary>
		/// Specifies whether the Print Options dialog is to be displayed.
		/// </summary>
		public bool ShowPrintOptions { get; set; }

		/// <summary>
		/// The box type to be used in the preview.
		/// </summary>
		public LlBoxType BoxType { get; set; }
		
		/// <summary>
		/// The desired print destination.
		/// </summary>
		public LlPrintMode Destination { get; set; }
	}

	/// <summary>
	/// Stores the job options relevant for drilling down.
	/// </summary>
	internal class DrilldownPrintJobOptions :
		PrintJobOptions
	{
		/// <summary>
		/// The drilldown job id.
		/// </summary>
		public int JobId { get; set; }

		/// <summary>
		/// The parent relation key used to select the drilldown records.
		/// </summary>
		public string ParentKey { get; set; }

		/// <summary>
		/// The drilldown target table key.
		/// </summary>
		public string ChildKey { get; set; }

		/// <summary>
		/// The key value of the parent row.
		/// </summary>
		public string KeyValue { get; set; }

		/// <summary>
		/// The name of the parent table.
		/// </summary>
		public string ParentTableName { get; set; }

		/// <summary>
		/// The file name of the target preview file.
		/// </summary>
		public string PreviewFileName { get; set; }

		/// <summary>
		/// The name of the master relation from which this drilldown is called, optional.
		/// </summary>
		public string RelationName { get; set; }

		/// <summary>
		/// The name of the table the target project file is bound to.
		/// </summary>
		public string TableName { get; set; }

		/// <summary>
		/// The tooltip text of the drilldown window.
		/// </summary>
		public string TooltipText { get; set; }

		/// <summary>
		/// The parameter passed to this drilldown event.
		/// </summary>
		public int UserParameter { get; set; }

		/// <summary>
		/// The handle to the parent window, optional.
		/// </summary>
		public IntPtr WindowHandle { get; set; }

		/// <summary>
		/// The data provider used for the drilldown.
		/// </summary>
		public IDataProvider DataSource { get; set; }

		/// <summary>
		/// Additional attach information.
		/// </summary>
		public IntPtr AttachInfo { get; set; }

		/// <summary>
		/// The value of the filter string.
		/// </summary>
		public string FilterString { get; set; }

		/// <summary>
		/// The culture info used for the drilldown.
		/// </summary>
		public System.Globalization.CultureInfo CultureInfo { get; set; }
    }

	/// <summary>
	/// Stores the job options relevant for triggered print jobs.
	/// </summary>
	internal class TriggeredPrintJobOptions :
		DrilldownPrintJobOptions
	{
		/// <summary>
		/// The ID of the report to print.
		/// </summary>
		public string ReportId { get; set; }

		/// <summary>
		/// The format of the exported file.
		/// </summary>
		public string ExportFormat { get; set; }

		/// <summary>
		/// The file name of the exported file.
		/// </summary>
		public string ExportFile { get; set; }

		/// <summary>
		/// the path where to save the resulting file.
		/// </summary>
		public string ExportPath { get; set; }
	}

	/// <summary>
	/// Provides information about triggered prints.
	/// </summary>
	internal class TriggeredPrintJobInfo
	{
		/// <summary>
		/// Gets or sets the export file name.
		/// </summary>
		public string ExportFile { get; set; }

		/// <summary>
		/// Gets or sets the export file path.
		/// </summary>
		public string ExportPath { get; set; }
	}

	/// <summary>
	/// Stores the job options for the inplace design dialog.
	/// </summary>
	internal class DesignerPrintJobOptions :
		PrintJobOptions
	{
		/// <summary>
		/// The handle to the preview control.
		/// </summary>
		public IntPtr ControlHandle { get; set; }

		/// <summary>
		/// The file name of the original project file.
		/// </summary>
		public string OriginalProjectFile { get; set; }

		/// <summary>
		/// The identifier of the event handle.
		/// </summary>
		public IntPtr EventHandle { get; set; }

		/// <summary>
		/// The number of pages.
		/// </summary>
		public int PageCount { get; set; }

		/// <summary>
		/// The fixed export format, optional.
		/// </summary>
		public string FixedExportFormat { get; set; }

        /// <summary>
        /// Determines whether to suppress the designer dialog or not.
        /// </summary>
        public bool SuppressDialog { get; set; }
    }

	/// <summary>
	/// Specifies the job options relevant for exporting.
	/// </summary>
	internal class ExportPrintJobOptions :
        PrintJobOptions
	{
		/// <summary>
		/// The passed in export configuration.
		/// </summary>
		public ExportConfiguration ExportConfiguration { get; set; }
	}

	/// <summary>
	/// Bundles the per-kind localization lists for one component; the identifier list is built on
	/// the table list so identifier lookups can use translated table names.
	/// </summary>
	[Browsable(false)]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public sealed class ListLabelDictionary :
		IQueryableLocalizationDictionary, ILocalizationDictionary
	{
		#region private fields

		ListLabelLocalizationHelper _tables;
		ListLabelLocalizationHelper _relations;
		ListLabelLocalizationHelper _sortOrders;
		ListLabelLocalizationHelper _staticTexts;
		ListLabelIdentifierLocalizationHelper _identifiers;

		#endregion private fields

		#region construction

		internal ListLabelDictionary(ListLabel parent)
		{
			_tables = new ListLabelLocalizationHelper(parent, LlDictionaryType.Table);
			_relations =
				new ListLabelLocalizationHelper(parent, LlDictionaryType.Relation);
			_sortOrders =
				new ListLabelLocalizationHelper(parent, LlDictionaryType.SortOrder);
			_staticTexts =
				new ListLabelLocalizationHelper(parent, LlDictionaryType.Static);
			_identifiers = new ListLabelIdentifierLocalizationHelper(parent, _tables);
		}

		#endregion // construction

		#region properties

		IQueryableTranslationList IQueryableLocalizationDictionary.Tables
		{ get { return _tables; } }

		ITranslationList ILocalizationDictionary.Tables
		{ get { return _tables; } }

		IQueryableTranslationList IQueryableLocalizationDictionary.Relations
		{ get { return _relations; } }

		ITranslationList ILocalizationDictionary.Relations
		{ get { return _relations; } }


		IQueryableTranslationList IQueryableLocalizationDictionary.SortOrders
		{ get { return _sortOrders; } }

		ITranslationList ILocalizationDictionary.SortOrders
		{ get { return _sortOrders; } }


		IQueryableTranslationList IQueryableLocalizationDictionary.StaticTexts
		{ get { return _staticTexts; } }

		ITranslationList ILocalizationDictionary.StaticTexts
		{ get { return _staticTexts; } }


		IQueryableIdentifierTranslationList IQueryableLocalizationDictionary.Identifiers
		{ get { return _identifiers; } }

		ITranslationList ILocalizationDictionary.Identifiers
		{ get { return _identifiers; } }

		#endregion // properties

		#region methods

		/// <summary>
		/// Each list clears itself and also notifies the engine, so this resets every dictionary
		/// kind both here and in the core.
		/// </summary>
		void IQueryableLocalizationDictionary.Clear()
		{
			_tables.Clear();
			_relations.Clear();
			_sortOrders.Clear();
			_staticTexts.Clear();
			_identifiers.Clear();
		}

		#endregion // methods
	} // ListLabelDictionary

	[Browsable(false)]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public abstract class ListLabelLocalizationHelperBase :
		ITranslationList, IQueryableTranslationList, IEnumerable<int>
	{
		#region private fields

		Dictionary<int, UniqueValueDictionary<string,string>> _localizedIdentifiers;
		ListLabel _parent;
		LlDictionaryType _dictionaryType;

		#endregion // private fields

		#region instance methods

		List<int> _LCIDs = new List<int>();

		protected ListLabelLocalizationHelperBase(ListLabel myParent,
			LlDictionaryType glossaryType)
		{
			_localizedIdentifiers =
				new Dictionary<int,UniqueValueDictionary<string, string>>();
			_parent = myParent;
			_dictionaryType = glossaryType;
		}

		#region properties

		protected ListLabel Parent
		{
			get { return _parent; }
		}

		public IEnumerator<int> GetEnumerator()
		{
			foreach (int key in _localizedIdentifiers.Keys)
				yield return key;
		}

		protected LlDictionaryType DictionaryType
		{
			get { return _dictionaryType; }
		}

		#endregion // properties

		#region methods

		#region implementation of IEnumerable<int>

		public IEnumerable<int> LCIDs { get { return _LCIDs.AsReadOnly(); } }

		#endregion // implementation of IEnumerable<int>

		#region implementation of ITranslationList

		public abstract void Add(string itemName, string itemDisplayName);

		public abstract void Add(string itemName, string itemDisplayName, int LCID);

		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public UniqueValueDictionary<string, string> this[int LCID]
		{
			// Reading an unknown LCID creates an empty entry and records the LCID, so a mere
			// lookup makes Empty false and adds the LCID to LCIDs and the enumeration.
			get
			{
				if (!_localizedIdentifiers.ContainsKey(LCID))
				{
					_localizedIdentifiers.Add(LCID,
						new UniqueValueDictionary<string, string>(Parent.Logger));
					_LCIDs.Add(LCID);
				}

				return _localizedIdentifiers[LCID];
			}
		}

		public bool Contains(string itemName)
		{
			bool returnValue = false;

			// Walks every language recorded so far; true as soon as any one language holds the
			// item.
			foreach (int lcid in this.LCIDs)
			{
				if (this[lcid].ContainsKey(itemName))
				{
					returnValue = true;
					break;
				}
			}

			return returnValue;
		}

		#endregion // implementation of ITranslationList

		#region implementation of IQueryableTranslationList

		public bool Contains(string itemName, int LCID)
		{
			// Checked first so a query does not create an entry through the indexer.
			if (!_localizedIdentifiers.ContainsKey(LCID))
				return false;

			return this[LCID].ContainsKey(itemName);
		}

		public bool Empty
		{
			get { return _localizedIdentifiers.Count == 0; }
        }

        /// <summary>
        /// Clears all items.
        /// </summary>
        public virtual void Clear()
		{
			_localizedIdentifiers.Clear();
			_LCIDs.Clear();

            // LCID zero with null name and text tells the engine to drop its entries for this
            // dictionary type, keeping it in step with the local clear.
            Parent.Core.LlLocAddDictionaryEntry(0, null, null, DictionaryType);
        }

		ICollection<KeyValuePair<string, string>>
			IQueryableTranslationList.this[int lcid]
		{
			// Unlike the public indexer this one throws for an unknown LCID instead of creating
			// it.
			get { return _localizedIdentifiers[lcid]; }
		}

		#endregion // implementation of IQueryableTranslationList

		#endregion // public methods

		#region methods

		public string GetItemDisplayName(string itemName, bool returnItemIfNotFound,
			int LCID)
		{
			// An unknown LCID gets created by this lookup when other languages already exist.
			// Missing items give either an empty string or the item name itself, never null.
			if (Empty || !this[LCID].ContainsKey(itemName))
			{
				if (!returnItemIfNotFound)
					return string.Empty;
				else
					return itemName;
			}

			return this[LCID][itemName].ToString();
		}

		public string GetItemDisplayName(string itemName, bool returnItemIfNotFound)
		{
			// LCID zero is the language-neutral slot used by the overloads without an LCID.
			return GetItemDisplayName(itemName, returnItemIfNotFound, 0);
		}

		public string GetItemDisplayName(string itemName)
		{
			return GetItemDisplayName(itemName, false);
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}


		#endregion methods

		#endregion instance methods
	} // class ListLabelLocalizationHelperBase
} // namespace evrilix.ListLabel23
