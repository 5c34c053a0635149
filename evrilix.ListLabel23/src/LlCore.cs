// The wrapper's engine entry: every engine call of ListLabel goes through LlCore, which forwards it to the
// stand-in report engine (stubs/ReportEngine) and maps its return codes through LLException.CheckReturn.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Mail;
using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.Repository;
using ReportEngine;

namespace evrilix.ListLabel23
{
	/// <summary>
	/// The notification callback that LlJobOpen wires to the job's Notify hook: the engine's
	/// message is narrowed to short, its value passed as IntPtr, and the user parameter is always
	/// 0.
	/// </summary>
	public delegate IntPtr LlCallbackHandler(short nMsg, IntPtr lParam, int lUserParam);

	/// <summary>Result of splitting a native aggregate's first parameter "Table.Column" into its table and expression.</summary>
	internal sealed class NativeExpressionParseResult
	{
		/// <summary>
		/// Splits at the first dot only, so "Orders.Items.Amount" gives base table "Orders". An
		/// expression without a dot, or one that starts with a dot such as ".Amount", gets a null
		/// BaseTableName.
		/// </summary>
		public NativeExpressionParseResult(string expression)
		{
			Expression = expression;
			int dot = expression.IndexOf('.');
			BaseTableName = dot > 0 ? expression.Substring(0, dot) : null;
		}

		public string Expression { get; }
		public string BaseTableName { get; }

		/// <summary>The expression as filter for the table: its own column names, no parameters.</summary>
		public string GetTranslatedFilter(out object[] filterValues, string tableName)
		{
			// The filter carries no parameters, so the out array is always empty and never null.
			filterValues = new object[0];
			// Every occurrence of the table prefix is removed, not only a leading one. For table
			// "Orders", "Orders.Amount > Orders.Limit" becomes "Amount > Limit". string.Replace
			// compares ordinally, so a prefix in different casing stays.
			return Expression.Replace(tableName + ".", string.Empty);
		}
	}

	/// <summary>A repository item descriptor of the stand-in engine: "type\tparent id\tdescription".</summary>
	internal sealed class LlRepositoryItemDescriptorBlob : ILlRepositoryItemDescriptor
	{
		private readonly string[] _parts;
		/// <summary>
		/// Appending two tabs guarantees at least three parts, so indexes 0 to 2 always exist. A
		/// null blob gives three empty parts; "Report\tp1" gives "Report", "p1", "" and one more
		/// empty part.
		/// </summary>
		public LlRepositoryItemDescriptorBlob(string blob) { _parts = ((blob ?? string.Empty) + "\t\t").Split('\t'); }
		public int GetItemType(out object type) { type = _parts[0]; return 0; }
		public int GetUIDescription(int lcid, out object description) { description = _parts[2]; return 0; }
		/// <summary>
		/// Convert.ToString turns a null description into an empty string, so part 2 never becomes
		/// null.
		/// </summary>
		public int SetUIDescription(int lcid, object description) { _parts[2] = Convert.ToString(description); return 0; }
		/// <summary>
		/// Only the first three parts are joined back, so the padding added in the constructor and
		/// any fields past the description are dropped.
		/// </summary>
		public int GetBLOB(out object descriptor) { descriptor = string.Join("\t", _parts, 0, 3); return 0; }
		public int GetParentId(out object description) { description = _parts[1]; return 0; }
	}

	/// <summary>
	/// One core per ListLabel component holds the current ReportJob, handle tables for parsed
	/// expressions and RTF editors, and an aggregate cache. The debug sinks and mail jobs are
	/// static and shared by every core in the process. Members that go through Job need an open
	/// job: LlJobOpen or the job-handle constructor.
	/// </summary>
	public sealed class LlCore : IDisposable
	{
		public enum ProcessType { pt32Bit, pt64Bit }

		/// <summary>
		/// IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit one.
		/// </summary>
		public static ProcessType CurrentProcessType => IntPtr.Size == 4 ? ProcessType.pt32Bit : ProcessType.pt64Bit;

		private static LlDebug _debug;
		private static int _dialogMode;
		private static int _nextSinkHandle;
		/// <summary>
		/// Shared by all threads and cores, so every access locks the dictionary itself.
		/// </summary>
		private static readonly Dictionary<IntPtr, ILlLogger> DebugSinks = new Dictionary<IntPtr, ILlLogger>();

		/// <summary>
		/// Null for the parameterless constructor; CallDesignerFunction then finds no functions.
		/// </summary>
		private readonly ListLabel _parent;
		private ReportJob _job;
		private LlCallbackHandler _callback;
		/// <summary>
		/// Each value is the expression text prefixed with "F" (parsed with fields) or "V"
		/// (variables only), so LlExprEvaluateVar can replay the parse mode.
		/// </summary>
		private readonly Dictionary<IntPtr, string> _expressions = new Dictionary<IntPtr, string>();
		/// <summary>
		/// Keys come from the same _nextHandle counter as _expressions, so an expression handle and
		/// an RTF handle are never equal within one core.
		/// </summary>
		private readonly Dictionary<IntPtr, RtfEditor> _rtfObjects = new Dictionary<IntPtr, RtfEditor>();
		/// <summary>
		/// Keyed by the caller's hash and filled by TryGetCachedNativeAggregateResult. Nothing in
		/// this class clears it, so entries last as long as the core.
		/// </summary>
		private readonly Dictionary<int, object> _aggregateCache = new Dictionary<int, object>();
		private string _exprError = string.Empty;
		/// <summary>
		/// Starts at 1 so that no handle is IntPtr.Zero, which LlExprParse returns on a parse
		/// failure.
		/// </summary>
		private int _nextHandle = 1;

		internal LlCore() { }

		internal LlCore(ListLabel parent)
		{
			_parent = parent;
			Fields = new FieldCollection(parent);
			Variables = new VariableCollection(parent);
			ChartFields = new ChartFieldCollection(parent);
		}

		/// <summary>
		/// Attaches to a job opened elsewhere. With OwnsJob false, neither LlJobClose nor Dispose
		/// closes it. If ReportJob.Get returns null, _job stays null and Job throws.
		/// </summary>
		internal LlCore(ListLabel parent, int jobHandle) : this(parent)
		{
			_job = ReportJob.Get(jobHandle);
			OwnsJob = false;
		}

		/// <summary>A core for another thread of the same component: shares the job and the data collections.</summary>
		internal LlCore(LlCore other)
		{
			// OwnsJob keeps its default of false, so disposing this core leaves the shared job
			// open. Global options, expressions, RTF objects and the aggregate cache start empty
			// rather than shared.
			_parent = other._parent;
			_job = other._job;
			_callback = other._callback;
			Fields = other.Fields;
			Variables = other.Variables;
			ChartFields = other.ChartFields;
		}

		/// <summary>
		/// Throws LL_Bad_JobHandle_Exception when no job is open. Handle, Language and IsPrinting
		/// read _job directly and give -1 or false instead.
		/// </summary>
		private ReportJob Job => _job ?? throw new LL_Bad_JobHandle_Exception("No job is open.");

		public int Handle => _job?.Handle ?? -1;
		public bool OwnsJob { get; private set; }
		public int Language => _job?.Language ?? -1;
		internal PrintJobOptions Options { get; set; }
		public FieldCollection Fields { get; }
		public VariableCollection Variables { get; }
		public ChartFieldCollection ChartFields { get; }
		/// <summary>
		/// These six lists are emptied together by CleanUpDataStructure.
		/// </summary>
		public List<string> PassedTables { get; } = new List<string>();
		public List<string> PassedRelations { get; } = new List<string>();
		public List<string> SuppressedTables { get; } = new List<string>();
		public List<string> VisitedRelations { get; } = new List<string>();
		public List<ITableRelation> DelayedRelations { get; } = new List<ITableRelation>();
		public List<string> RootTables { get; } = new List<string>();
		public bool DomActive => false;
		public bool IsPrinting => _job != null && _job.IsPrinting;
		public bool NeedsScalingInCallback => false;
		public bool IsDesigningFromStream { get; set; }
		public bool IsDrilldownDenied { get; set; }
		public IntPtr ParentHandle { get; set; }
		public string FileNamePendingPrint { get; set; }
		public string TempPath { get; set; }
		public IRepository FileRepository { get; private set; }
		public string FixedPrinterName
		{
			// Reading or writing the printer name needs an open job.
			get => Job.FixedPrinterName;
			set => Job.FixedPrinterName = value;
		}

		public event EventHandler<DrilldownJobEventArgs> DrilldownJob;
		public void OnDrilldownJob(object sender, DrilldownJobEventArgs e) => DrilldownJob?.Invoke(sender, e);

		public IntPtr GetActiveWindow() => ParentHandle;

		public void CleanUpDataStructure()
		{
			// Clears each of the six data-structure lists in one step, leaving the job's own
			// fields and variables untouched.
			PassedTables.Clear();
			PassedRelations.Clear();
			SuppressedTables.Clear();
			VisitedRelations.Clear();
			DelayedRelations.Clear();
			RootTables.Clear();
		}

		public IList<string> GetUsedTables() => null;
		/// <summary>
		/// Appends "*" to the table name and asks the job about both fields and variables; a use in
		/// either gives true.
		/// </summary>
		public bool UsedIdentifiersContainTable(string tableName) => Job.IsFieldUsed(tableName + "*") || Job.IsVariableUsed(tableName + "*");

		public void SetFileRepository(IRepository repository) => FileRepository = repository;

		#region job

		/// <summary>
		/// Order matters. Options stored while no job was open are copied into the new job first,
		/// then the designer-function and notification hooks are attached. The Notify lambda reads
		/// _callback on each message, so a callback set after opening still receives messages.
		/// </summary>
		public void LlJobOpen(int language)
		{
			_job = ReportJob.Open(language);
			foreach (var option in _globalOptions) _job.Options[option.Key] = option.Value;
			_job.Functions = CallDesignerFunction;
			_job.Notify = (message, value) => _callback?.Invoke((short)message, (IntPtr)value, 0);
			OwnsJob = true;
		}

		/// <summary>The engine calls the component's designer functions by name through IDesignerFunction.Execute.</summary>
		private object CallDesignerFunction(string name, object[] args)
		{
			// The engine resolves designer functions by name; without a parent component there are
			// none, and the call yields null.
			if (_parent == null) return null;
			foreach (DesignerFunction function in _parent.DesignerFunctions)
			{
				// The first function whose name matches, ignoring case, handles the call; any
				// later duplicates are not reached.
				if (!string.Equals(function.FunctionName, name, StringComparison.OrdinalIgnoreCase)) continue;
				// Always four argument slots. With two engine arguments, a[2] and a[3] stay null.
				// Beyond four, extra arguments are dropped, although the full count args.Length is
				// still passed.
				var a = new object[4];
				Array.Copy(args, a, Math.Min(4, args.Length));
				// The decimals value starts at 0, and the type outputs are not returned; only the
				// result object goes back to the engine.
				int decimals = 0;
				// The function's return code goes through LLException.CheckReturn before its
				// result is used.
				LLException.CheckReturn(((DesignerExtensions.IDesignerFunction)function).Execute(out object result, out int type, out int typeLL, ref decimals, args.Length, a[0], a[1], a[2], a[3]));
				return result;
			}
			// No function with that name: the engine gets null.
			return null;
		}

		/// <summary>
		/// LCID 1031 opens a job with language 0; every other LCID opens one with language 1.
		/// </summary>
		public void LlJobOpenLCID(int lcid) => LlJobOpen(lcid == 1031 ? 0 : 1);

		public void LlJobClose()
		{
			// Only a job this core opened is closed. _job is cleared either way, so later Job
			// accesses throw.
			if (OwnsJob) _job?.Close();
			_job = null;
		}

		public void Dispose()
		{
			// Disposing closes the job only when this core opened it.
			if (OwnsJob) LlJobClose();
		}

		public void LlSetNotificationCallback(LlCallbackHandler callback) => _callback = callback;

		public static void LlSetDebug(LlDebug debug) => _debug = debug;
		public static void LlSetDlgboxMode(int mode) => _dialogMode = mode;

		public static IntPtr SetDebugSinkForCurrentThreadFromLogger(ILlLogger logger)
		{
			lock (DebugSinks)
			{
				// Each call gets the next number (1, 2, 3, …) under the lock. Handles are not
				// reused, and the logger stays registered until LlRemoveDebugSinkForCurrentThread
				// removes it.
				var handle = (IntPtr)(++_nextSinkHandle);
				DebugSinks[handle] = logger;
				return handle;
			}
		}

		public static void LlRemoveDebugSinkForCurrentThread(IntPtr handle)
		{
			// Removing a handle that is not registered does nothing.
			lock (DebugSinks) DebugSinks.Remove(handle);
		}

		public static string LlGetErrortext(int errorCode) => ReportJob.ErrorText(errorCode);

		/// <summary>
		/// Builds the temp folder path, the prefix, 32 hex digits of a new GUID, a dot, then the
		/// extension with leading dots trimmed. For example, prefix "repo" with ".lst" gives "repo"
		/// plus 32 hex digits plus ".lst" in the temp folder.
		/// </summary>
		public static string LlGetTempFileName(string prefix, string extension, int options) =>
			Path.Combine(Path.GetTempPath(), prefix + Guid.NewGuid().ToString("N") + "." + extension.TrimStart('.'));

		/// <summary>Repository ids of the stand-in engine start with "repository://".</summary>
		public static bool IsRepositoryID(string projectFile) => projectFile != null && projectFile.StartsWith("repository://", StringComparison.OrdinalIgnoreCase);

		public static string LlRepositoryGetNewId() => "repository://" + Guid.NewGuid().ToString("B");

		/// <summary>A repository item as the engine reads it: loaded through the repository into a temporary file.</summary>
		private string RepositoryFile(string projectFile)
		{
			// Returns the input itself when no copy is needed. Callers compare the result with
			// their argument to tell whether they hold a temporary copy that must be written back.
			if (!IsRepositoryID(projectFile) || FileRepository == null) return projectFile;
			string file = LlGetTempFileName("repo", "lst", 0);
			// The file is created before Load so the repository writes into it through the native
			// stream pointer. Disposing both before returning leaves the file complete and closed
			// for the engine to open.
			using (var stream = new FileStream(file, FileMode.Create, FileAccess.ReadWrite))
			using (var repository = new LlCoreRepository(FileRepository))
				LLException.CheckReturn(repository.Load(IntPtr.Zero, projectFile, NativeStream.Pointer(stream)));
			return file;
		}

		/// <summary>Writes a file back as repository item through the repository: with the item's type and descriptor, or as new item of the project's type.</summary>
		private void SaveToRepository(string id, string file, LlProject projectType)
		{
			// An existing item keeps its own type and descriptor. A new one gets the project
			// type's repository type and the descriptor "type\t\t" with empty parent id and
			// description, the layout LlRepositoryItemDescriptorBlob reads.
			var item = FileRepository.ContainsItem(id) ? FileRepository.GetItem(id) : null;
			string type = item?.Type ?? RepositoryItemType.FromLlProject(projectType).Value;
			using (var stream = File.OpenRead(file))
			using (var repository = new LlCoreRepository(FileRepository))
				LLException.CheckReturn(repository.Save(IntPtr.Zero, id, type, null, NativeStream.Pointer(stream), item?.Descriptor ?? string.Join("\t", type, string.Empty, string.Empty)));
		}

		/// <summary>Stores a file as repository item (descriptor "type\tparent id\tfile name") through the repository's COM wrapper.</summary>
		public void LlRepositoryCreateItemFromFile(IntPtr repository, string type, string itemId, string parentId, string filePath, string userImportData)
		{
			// The IUnknown pointer is turned into the repository's managed wrapper. The stored
			// descriptor uses the file's name without its folder as the description.
			using (var stream = File.OpenRead(filePath))
				LLException.CheckReturn(((ILlRepository)System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(repository))
					.Save(IntPtr.Zero, itemId, type, userImportData, NativeStream.Pointer(stream), string.Join("\t", type, parentId, Path.GetFileName(filePath))));
		}

		/// <summary>Stores an empty repository item of a type.</summary>
		public static void LlRepositoryCreateItemForType(IntPtr repository, string type, string itemId, string parentId) =>
			LLException.CheckReturn(((ILlRepository)System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(repository))
				.Save(IntPtr.Zero, itemId, type, null, IntPtr.Zero, string.Join("\t", type, parentId, string.Empty)));
		/// <summary>
		/// Wraps the descriptor text without calling the repository; a null descriptor gives three
		/// empty fields.
		/// </summary>
		public static ILlRepositoryItemDescriptor LlRepositoryCreateItemFromBLOB(string descriptor) => new LlRepositoryItemDescriptorBlob(descriptor);

		/// <summary>The engine's resource string of the id (EngineStrings); empty for an id it has none for.</summary>
		public string LoadString(int id) => LoadString(Handle, id);
		/// <summary>
		/// The id is cast to uint for the lookup, and a missing string becomes empty rather than
		/// null.
		/// </summary>
		public static string LoadString(int job, int id) => EngineStrings.Get(EngineStrings.Module, (uint)id) ?? string.Empty;

		#endregion

		#region options

		public void LlSetOption(LlOption option, int value)
		{
			// Switching the data provider off with 0 first drops the job's data source. This needs
			// an open job even though the integer overload would otherwise store a global option.
			if (option == LlOption.LLXDataProvider && value == 0) Job.DataSource = null;
			LlSetOption((int)option, value);
		}
		/// <summary>An option set while no job is open is a global one of the engine: the next job opened takes it.</summary>
		public void LlSetOption(int option, int value)
		{
			// Before LlJobOpen, LlSetOption(x, 5) lands in _globalOptions and is copied into each
			// job this core opens later. Once a job is open, writes go only to that job and leave
			// the global value as it was.
			if (_job == null) _globalOptions[option] = value;
			else Job.Options[option] = value;
		}
		private readonly Dictionary<int, int> _globalOptions = new Dictionary<int, int>();
		/// <summary>LLXDataProvider hands the engine the wrapper's data provider (an IUnknown); the engine then pulls the rows itself.</summary>
		public void LlSetOption(LlOption option, IntPtr value)
		{
			// A non-zero pointer becomes the job's data source, wrapped in ProviderData;
			// IntPtr.Zero removes it. Either way the raw value is also stored as an ordinary
			// option.
			if (option == LlOption.LLXDataProvider)
				Job.DataSource = value == IntPtr.Zero ? null : new ProviderData(ProviderFromUnknown(value));
			LlSetOption((int)option, (int)value);
		}

		private ILlDataProvider ProviderFromUnknown(IntPtr unknown)
		{
			try
			{
				// Uses the COM object directly when it implements ILlDataProvider. Otherwise, or
				// when the runtime raises NotSupportedException, a proxy over the parent component
				// is used. Other exceptions propagate.
				if (System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(unknown) is ILlDataProvider provider) return provider;
			}
			catch (NotSupportedException) { }
			return new DataProviderInterfaceProxyRoot(_parent);
		}

		/// <summary>The engine's view of a data provider: open a table (or a child table of its current row), step through its rows, define a row's fields.</summary>
		private sealed class ProviderData : IReportData
		{
			/// <summary>
			/// Every table opens from the root provider and each child table from the table on top
			/// of the stack. CloseTable pops and disposes the top, so opens and closes must pair
			/// like brackets.
			/// </summary>
			private readonly ILlDataProvider _root;
			private readonly Stack<ILlDataProvider> _tables = new Stack<ILlDataProvider>();
			/// <summary>
			/// Stack.Peek throws InvalidOperationException when no table is open.
			/// </summary>
			private ILlDataProvider Current => _tables.Peek();
			internal ProviderData(ILlDataProvider root) { _root = root; }

			public bool OpenTable(string table) => Opened(_root.OpenTable(table, out object provider), provider);
			public bool OpenChildTable(string relation) => Opened(Current.OpenChildTable(relation, out object provider), provider);

			private bool Opened(int result, object provider)
			{
				// A non-zero result or an object that is not a provider counts as failure, and the
				// stack is left unchanged.
				if (result != 0 || !(provider is ILlDataProvider opened)) return false;
				_tables.Push(opened);
				return true;
			}

			public int RowCount()
			{
				int count = 0;
				// -1 signals that the provider could not report a count.
				return Current.GetRowCount(ref count) == 0 ? count : -1;
			}

			/// <summary>
			/// The provider returns 0 when it moved to a row; anything else ends the iteration.
			/// </summary>
			public bool MoveNext() => Current.MoveNext() == 0;

			public void DefineRow(bool forDesign)
			{
				object parentPath = null;
				// Always defines base, parent and row-mode identifiers. forDesign picks syntax
				// parsing for the designer instead of real data for printing. The parent path
				// starts null, and whatever the provider returns there is discarded.
				var mode = DataDefinitionModes.BaseIdentifiers | DataDefinitionModes.ParentIdentifiers | DataDefinitionModes.RowModeField | (forDesign ? DataDefinitionModes.SyntaxParsingForDesign : DataDefinitionModes.RealDataForPrint);
				Current.DefineRow((int)mode, ref parentPath);
			}

			public void CloseTable()
			{
				// Closing with no open table is ignored.
				if (_tables.Count > 0) _tables.Pop().Dispose();
			}
		}
		/// <summary>
		/// Unlike the LlOption overload, this one passes LLXDataProvider through without touching
		/// the job's data source.
		/// </summary>
		public void LlSetOption(int option, IntPtr value) => LlSetOption(option, (int)value);
		/// <summary>
		/// An option never set reads as 0; needs an open job.
		/// </summary>
		public int LlGetOption(LlOption option) => Job.Options.TryGetValue((int)option, out int value) ? value : 0;
		public IntPtr LlGetOption(LlConfigurationOption option) => option == LlConfigurationOption.ListLabelResourcesDLL ? EngineStrings.Module : IntPtr.Zero;
		/// <summary>
		/// Static lookup by job handle; an unknown job or an unset option gives 0.
		/// </summary>
		public static int LlGetOption(int job, int option) => ReportJob.Get(job)?.Options.TryGetValue(option, out int value) == true ? value : 0;

		/// <summary>Option strings (LicensingInfo among them) go to the engine untouched.</summary>
		public void LlSetOptionString(LlOptionString option, string value) => LlSetOptionString((int)option, value);
		/// <summary>
		/// Stored per job, so an open job is required.
		/// </summary>
		public void LlSetOptionString(int option, string value) => Job.OptionStrings[option] = value;
		/// <summary>
		/// An unset option string reads as empty, not null.
		/// </summary>
		public string LlGetOptionString(LlOptionString option) => Job.OptionStrings.TryGetValue((int)option, out string value) ? value : string.Empty;

		/// <summary>
		/// Parameters are keyed by key alone, so the same key set for two targets keeps the last
		/// value.
		/// </summary>
		public void LlXSetParameter(LlExtensionType type, string target, string key, string value) => Job.ExportParameters[key] = value;

		public string LlGetProjectParameter(string name) => Job.ProjectParameters.TryGetValue(name, out string value) ? value : string.Empty;
		public void LlSetProjectParameter(string name, string value) => Job.ProjectParameters[name] = value;

		public void LlLocAddDictionaryEntry(int lcid, string key, string value, LlDictionaryType type) { }
		public void LlDesignerAddAction(int id, int flags, string menuText, string menuHierarchy, string tooltip, int icon, IntPtr reserved) { }
		public void LlDesignerProhibitFunction(string function) { }
		public void LlViewerProhibitAction() { }

		#endregion

		#region data structure

		/// <summary>
		/// Clears the job's variables so the following LlDefineVariableExt calls build a fresh set.
		/// </summary>
		public void LlDefineVariableStart() => Job.Variables.Clear();
		public void LlDefineVariableExt(string name, string value, LlFieldType type) => Job.DefineVariable(name, value, (int)type);
		/// <summary>
		/// The handle is stored as its decimal text.
		/// </summary>
		public void LlDefineVariableExtHandle(string name, nint value, LlFieldType type) => Job.DefineVariable(name, value.ToString(), (int)type);
		public void LlDefineFieldStart() => Job.Fields.Clear();
		public void LlDefineFieldExt(string name, string value, LlFieldType type) => Job.DefineField(name, value, (int)type);
		public void LlDefineFieldExtHandle(string name, nint value, LlFieldType type) => Job.DefineField(name, value.ToString(), (int)type);
		public void LlDefineChartFieldStart() => Job.ChartFields.Clear();
		public void LlDefineChartFieldExt(string name, string value, LlFieldType type) => Job.DefineChartField(name, value, (int)type);

		public void LlDbAddTable(string tableName) => Job.AddTable(tableName);
		public void LlDbAddTable(string tableName, LlTableOptions options) => Job.AddTable(tableName);
		/// <summary>
		/// A relation is stored as a five-string array in the order child, parent, name, child
		/// columns, parent columns.
		/// </summary>
		public void LlDbAddTableRelation(string childTable, string parentTable, string relationName, string childColumns, string parentColumns) =>
			Job.Relations.Add(new[] { childTable, parentTable, relationName, childColumns, parentColumns });
		public void LlDbAddTableSortOrder(string tableName, string sortOrder, string displayName) => Job.SortOrders.Add(new[] { tableName, sortOrder, displayName });
		public void LlDbSetMasterTable(string tableName) => Job.MasterTable = tableName;

		public bool LlPrintIsFieldUsed(string name) => Job.IsFieldUsed(name);
		public bool LlPrintIsVariableUsed(string name) => Job.IsVariableUsed(name);
		public string LlUtilsIDFromOrgID(string name) => name;

		public string LlGetFieldContents(string name, bool evaluate)
		{
			foreach (var field in Job.Fields)
				if (string.Equals(field.Name, name, StringComparison.OrdinalIgnoreCase)) return field.Value;
			return string.Empty;
		}

		/// <summary>
		/// Enumeration starts from handle zero, before the first field.
		/// </summary>
		public IntPtr LlEnumGetFirstField(LlFieldType fieldType) => LlEnumGetNextEntry(IntPtr.Zero, fieldType);

		public IntPtr LlEnumGetNextEntry(IntPtr handle, LlFieldType fieldType)
		{
			// The handle is the 1-based index of the previous match, which is also the 0-based
			// index of the next field to test. With fields A (text), B (number) and C (text),
			// asking for text gives 1, then 3, then IntPtr.Zero.
			for (int i = (int)handle; i < Job.Fields.Count; i++)
				if (fieldType == LlFieldType.Unknown || (Job.Fields[i].Type & LlConst.LL_TYPEMASK) == ((int)fieldType & LlConst.LL_TYPEMASK))
					return (IntPtr)(i + 1);
			return IntPtr.Zero;
		}

		public void LlEnumGetEntry(IntPtr handle, ref string name, ref string varType, ref IntPtr value, ref LlFieldType type)
		{
			// Converts the 1-based handle back to an index. Outside the range, only name is set
			// (to empty); the other ref arguments keep their values.
			int index = (int)handle - 1;
			if (index < 0 || index >= Job.Fields.Count) { name = string.Empty; return; }
			name = Job.Fields[index].Name;
			type = (LlFieldType)Job.Fields[index].Type;
		}

		#endregion

		#region print loop

		/// <summary>
		/// Only the low four bits of the project type reach the engine; for example 0x21 becomes 1.
		/// A repository id prints from its temporary copy.
		/// </summary>
		public void LlPrintWithBoxStart(LlProject projectType, string projectFile, LlPrintMode printMode, LlBoxType boxType, IntPtr parentWindow, string title) =>
			LLException.CheckReturn(Job.PrintStart((int)projectType & 0x0F, RepositoryFile(projectFile), (int)printMode));

		/// <summary>Prints the page's variables; false when the engine asks to repeat (page full).</summary>
		public bool LlPrint() => LLException.CheckReturn(Job.Print()) != ReportJob.RepeatData;

		public int LlPrintFields() => LLException.CheckReturn(Job.PrintFields());
		public int LlPrintFieldsEnd() => LLException.CheckReturn(Job.PrintFieldsEnd());
		public void LlPrintResetProjectState() => Job.ResetProjectState();
		public void LlPrintDeclareChartRow(int flags) { }
		public string LlPrintDbGetCurrentTable() => Job.CurrentTable;
		public string LlPrintDbGetCurrentTableSortOrder() => string.Empty;
		public string LlPrintDbGetCurrentTableRelation() => string.Empty;
		public int LlPrintDbGetRootTableCount() => Job.RootTableCount;
		public void LlPrintDbGetCurrentTableFilter(ref object filter, ref object arguments) { filter = string.Empty; arguments = null; }
		public void LlPrintSetBoxText(string text, int percentage) { }
		public void LlPrintAbort() => Job.Abort();
		public int LlPrintEnd() => LlPrintEnd(0);
		/// <summary>
		/// With no job open, returns 0 without calling the engine.
		/// </summary>
		public int LlPrintEnd(int pages) => _job == null ? 0 : LLException.CheckReturn(_job.PrintEnd(PreviewFileName()));

		/// <summary>The preview file to write: the option PreviewFileName (else the project's name with ".ll"), moved into the temp path when one is set.</summary>
		private string PreviewFileName()
		{
			// Without a temp path, the option is used as is, even when empty.
			string file = LlGetOptionString(LlOptionString.PreviewFileName);
			if (string.IsNullOrEmpty(TempPath)) return file;
			// With TempPath "C:\t", no option set and project "C:\p\a.lst", the preview goes to
			// "C:\t\a.ll". A set option keeps only its file name.
			return Path.Combine(TempPath, Path.GetFileName(string.IsNullOrEmpty(file) ? Path.ChangeExtension(_job.ProjectFile, ".ll") : file));
		}

		/// <summary>
		/// Page index and last page come from the job's properties. An unset copy count reads as 1,
		/// and any other unset option as 0.
		/// </summary>
		public int LlPrintGetOption(LlPrintOption option) => option switch
		{
			LlPrintOption.PageIndex => Job.PageIndex,
			LlPrintOption.LastPage => Job.LastPage,
			LlPrintOption.Copies => Job.PrintOptions.TryGetValue((int)option, out int copies) ? copies : 1,
			_ => Job.PrintOptions.TryGetValue((int)option, out int value) ? value : 0
		};

		public void LlPrintSetOption(LlPrintOption option, int value)
		{
			// LastPage is kept both as the job property, which LlPrintGetOption reads, and in the
			// options table.
			if (option == LlPrintOption.LastPage) Job.LastPage = value;
			Job.PrintOptions[(int)option] = value;
		}

		public void LlPrintSetOptionString(LlPrintOptionString option, string value)
		{
			// Only the Export string is kept; other print option strings are not stored.
			if (option == LlPrintOptionString.Export) Job.ExportTarget = value;
		}

		public void LlPrintGetPrinterInfo(ref string printerName, ref string printerPort)
		{
			// An empty fixed printer name reports the printer name "ReportEngine". The port is the
			// writer's printer folder.
			printerName = string.IsNullOrEmpty(Job.FixedPrinterName) ? "ReportEngine" : Job.FixedPrinterName;
			printerPort = ReportWriter.PrinterFolder;
		}

		public int LlPrintOptionsDialog(IntPtr parentWindow, string title) => 0;
		public int LlSelectFileDlgTitleEx(IntPtr parentWindow, string title, LlProject projectType, ref string projectFile) => 0;

		/// <summary>
		/// The temp path set here is what PreviewFileName uses when the print ends.
		/// </summary>
		public void LlPreviewSetTempPath(string path) => TempPath = path;
		/// <summary>Shows the preview file (in tempPath when one is given) in the engine's preview window until the user closes it.</summary>
		public int LlPreviewDisplay(string previewFile, string tempPath, IntPtr parentWindow) =>
			LLException.CheckReturn(PreviewViewer.Show(string.IsNullOrEmpty(tempPath) ? previewFile : Path.Combine(tempPath, Path.GetFileName(previewFile)), parentWindow));

		public void LlPreviewDeleteFiles(string previewFile, string tempPath)
		{
			// Uses the same path rule as LlPreviewDisplay: with a temp path, only the file name is
			// kept. A missing file is skipped.
			string file = string.IsNullOrEmpty(tempPath) ? previewFile : Path.Combine(tempPath, Path.GetFileName(previewFile));
			if (File.Exists(file)) File.Delete(file);
		}

		/// <summary>Associates the job with a preview control's window (none for IntPtr.Zero); flag 1: the control deletes the file when done.</summary>
		public int LlAssociatePreviewControl(IntPtr control, int flags)
		{
			// IntPtr.Zero detaches the preview control.
			Job.PreviewWindow = control;
			Job.PreviewDeleteOnClose = (flags & 1) != 0;
			return 0;
		}

		public void LlTriggerExport(int sessionHandle, string reportId, string exportFormat, int flags) => LLException.CheckReturn(-57);

		#endregion

		#region design and project files

		/// <summary>Designs a project file, or a repository item's temporary copy that is then written back to the repository.</summary>
		public int LlDefineLayout(IntPtr parentWindow, string title, LlProject projectType, string projectFile)
		{
			// The design step edits the temporary copy when the project is a repository item.
			string file = RepositoryFile(projectFile);
			int result = LLException.CheckReturn(Job.DefineLayout(parentWindow, title, (int)projectType & 0x0F, file));
			// The path differs from the argument only when RepositoryFile made a copy, so plain
			// files are never written to the repository.
			if (file != projectFile) SaveToRepository(projectFile, file, projectType);
			return result;
		}

		public LlProject LlUtilsGetProjectType(string projectFile) => (LlProject)ReportJob.ProjectTypeOf(projectFile);

		public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile, string printerName) =>
			ReportJob.SetPrinterInPrinterFile(projectFile, printerName);

		/// <summary>
		/// Passes text before title and forwards the flags unchanged to the message box.
		/// </summary>
		public void LlDesignerShowMessage(string title, string text, int flags) =>
			NativeMethods.CtlMessageBoxEx64(ParentHandle, text, title, flags, 0);

		public void LlJobStateSave(Stream stream, bool includeProject, JobStateFlags flags) => Job.SaveState(stream, (int)flags);
		public void LlJobStateRestore(Stream stream, JobStateFlags flags) => Job.RestoreState(stream, (int)flags);

		/// <summary>A stored profile value as variant: empty is DBNull, ISO date/time a DateTime, a number a double, else the text.</summary>
		public static object GetVariantFromProfContents(string contents)
		{
			// Both null and empty give DBNull.
			if (string.IsNullOrEmpty(contents)) return DBNull.Value;
			var invariant = System.Globalization.CultureInfo.InvariantCulture;
			// The regex requires a four-two-two digit date shape first. A text with that shape
			// that does not parse as a date falls through to the number test.
			if (System.Text.RegularExpressions.Regex.IsMatch(contents, @"^\d{4}-\d{2}-\d{2}") && DateTime.TryParse(contents, invariant, System.Globalization.DateTimeStyles.RoundtripKind, out DateTime date)) return date;
			// NumberStyles.Float allows no thousands separators: "12.5" becomes 12.5, while
			// "1,234" stays text.
			if (double.TryParse(contents, System.Globalization.NumberStyles.Float, invariant, out double number)) return number;
			return contents;
		}

		#endregion

		#region project DOM

		/// <summary>A repository item is opened as its temporary copy; saving the project writes it back under the item's id.</summary>
		public void LlProjectOpen(LlProject projectType, string projectFile, int mode)
		{
			string file = RepositoryFile(projectFile);
			// The low four bits of the project type are passed, as for printing and designing.
			LLException.CheckReturn(Job.ProjectOpen((int)projectType & 0x0F, file, mode));
			// Remembered so that LlProjectSave without a file argument writes back to the opened
			// repository item; a plain file clears it.
			_projectRepositoryId = file != projectFile ? projectFile : null;
			_projectType = projectType;
		}

		private string _projectRepositoryId;
		private LlProject _projectType;

		/// <summary>From streams: the project is read from (and saved back to) a temporary file of the stand-in.</summary>
		public void LlProjectOpen(LlProject projectType, Stream projectStream, Stream printerSettingsStream, int mode)
		{
			// A new temporary file is made for each call, even when the stream is empty.
			string file = LlGetTempFileName("prj", "lst", 0);
			if (projectStream != null && projectStream.Length > 0)
				using (var target = File.Create(file)) projectStream.CopyTo(target);
			// For a null or empty stream, the mode's low four bits are replaced by 1: mode 0x12
			// becomes 0x11. The stream path then opens the temp file, so no repository id is
			// remembered.
			LlProjectOpen(projectType, file, projectStream != null && projectStream.Length > 0 ? mode : (mode & ~0x0F) | 1);
			// Kept so LlProjectSave can copy the saved project back into the stream.
			_projectStream = projectStream;
		}

		private Stream _projectStream;

		/// <summary>Saves to the project's file, or to a file given; a repository id (given, or the opened item's) is saved through the repository.</summary>
		public void LlProjectSave(string projectFile)
		{
			// Repository saving needs both a repository id and a repository set on this core.
			bool toRepository = IsRepositoryID(projectFile) && FileRepository != null;
			// A given file replaces the remembered target: a repository id becomes the new target,
			// and a plain path clears it. An empty argument keeps the target from LlProjectOpen.
			if (!string.IsNullOrEmpty(projectFile)) _projectRepositoryId = toRepository ? projectFile : null;
			LLException.CheckReturn(Job.ProjectSave(toRepository ? LlGetTempFileName("repo", "lst", 0) : projectFile));
			// Job.ProjectPath is taken as the file just saved and is written back under the
			// remembered id with its stored project type.
			if (_projectRepositoryId != null) SaveToRepository(_projectRepositoryId, Job.ProjectPath, _projectType);
			// Copies back into the source stream only when no file was given and the stream is
			// writable; SetLength(0) first drops the old contents.
			if (_projectStream != null && _projectStream.CanWrite && string.IsNullOrEmpty(projectFile))
			{
				_projectStream.SetLength(0);
				using (var source = File.OpenRead(Job.ProjectPath)) source.CopyTo(_projectStream);
			}
		}

		public void LlProjectClose()
		{
			// Only the stream reference is dropped; the stream itself is not disposed here.
			Job.ProjectClose();
			_projectStream = null;
		}

		/// <summary>
		/// With no project open, returns IntPtr.Zero.
		/// </summary>
		public IntPtr LlDomGetProject() => Job.Project?.Handle ?? IntPtr.Zero;

		/// <summary>The stand-in has no designer selection: no current object.</summary>
		public IntPtr LlDomGetCurrentObject(Dom.LlDomCurrentObjectLevel level) => (IntPtr)LLException.CheckReturn(-26);

		/// <summary>
		/// Unknown handles throw instead of giving null.
		/// </summary>
		private static DomNode Node(IntPtr handle) => DomNode.FromHandle(handle) ?? throw new LL_Bad_JobHandle_Exception("Unknown DOM handle.");

		/// <summary>The property names the DOM knows: those of the wrapper's DOM classes (a property not set yet reads empty).</summary>
		private static HashSet<string> _domPropertyNames;

		private static bool IsDomProperty(string name)
		{
			// Built once, on first use, by reflection and then reused.
			if (_domPropertyNames == null)
			{
				var names = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
				// Collects the declared properties, public and non-public, of every type in the
				// DOM assembly that derives from DomItem.
				foreach (var type in typeof(Dom.DomItem).Assembly.GetTypes())
					if (typeof(Dom.DomItem).IsAssignableFrom(type))
						foreach (var property in type.GetProperties(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.DeclaredOnly))
							names.Add(property.Name);
				// The set compares case-insensitively. A name without a dot, such as "Width", is
				// checked whole because LastIndexOf gives -1.
				_domPropertyNames = names;
			}
			// Formatter properties are named after their formatter, e.g. "Double.CountOfDecimals".
			return _domPropertyNames.Contains(name.Substring(name.LastIndexOf('.') + 1));
		}

		/// <summary>"_Type" reads the engine's type name of the object; an unknown name is LL_UnknownProperty_Exception.</summary>
		public static string LlDomGetProperty(IntPtr handle, string name)
		{
			var node = Node(handle);
			// "_Type" is answered before any property lookup.
			if (name == "_Type") return node.Type;
			string value = node.Get(name);
			// A stored value is returned even for a name the DOM classes lack. Only an unset,
			// unknown name goes to CheckReturn as ErrUnknownProperty; a known but unset one reads
			// as empty.
			if (value == null && !IsDomProperty(name)) LLException.CheckReturn(DomNode.ErrUnknownProperty);
			return value ?? string.Empty;
		}

		public static void LlDomSetProperty(IntPtr handle, string name, string value)
		{
			var node = Node(handle);
			// Uses the same check as LlDomGetProperty; a null value is stored as empty.
			if (node.Get(name) == null && !IsDomProperty(name)) LLException.CheckReturn(DomNode.ErrUnknownProperty);
			node.Properties[name] = value ?? string.Empty;
		}
		/// <summary>
		/// Unlike Node, an unknown handle gives false instead of throwing.
		/// </summary>
		public static bool PropertyExists(IntPtr handle, string name) => DomNode.FromHandle(handle)?.Properties.ContainsKey(name) == true;
		public static bool ObjectExists(IntPtr handle, string name) => DomNode.FromHandle(handle)?.Objects.ContainsKey(name) == true;
		public static IntPtr LlDomGetObject(IntPtr handle, string name)
		{
			var node = Node(handle);
			// Captured before node.Object is called, so the default axis is added only when the
			// list is first created.
			bool isNew = !node.Objects.ContainsKey(name);
			var obj = node.Object(name);
			// A chart engine's axis list starts with its default axis, as the engine's does.
			if (isNew && name.EndsWith("Axes")) obj.Insert(0, name.Replace("Axes", "Axis"));
			return obj.Handle;
		}
		public static int LlDomGetSubObjectCount(IntPtr handle) => Node(handle).Items.Count;

		public static IntPtr LlDomGetSubObject(IntPtr handle, int index)
		{
			var items = Node(handle).Items;
			// An index past the end goes to CheckReturn as ErrUnknownProperty. A negative index
			// reaches the list indexer, which throws ArgumentOutOfRangeException.
			if (index >= items.Count) LLException.CheckReturn(DomNode.ErrUnknownProperty);
			return items[index].Handle;
		}

		public static IntPtr LlDomCreateSubObject(IntPtr handle, int index, string type) => Node(handle).Insert(index, type).Handle;

		#endregion

		#region expressions

		public IntPtr LlExprParse(string expression, bool includeFields)
		{
			try
			{
				// Evaluating once checks the syntax. Only FormatException counts as a parse error;
				// any other exception propagates.
				Job.Evaluate(expression, includeFields);
			}
			catch (FormatException ex)
			{
				// The message stays in _exprError until the next failure; a successful parse does
				// not reset it.
				_exprError = ex.Message;
				return IntPtr.Zero;
			}
			var handle = (IntPtr)_nextHandle++;
			// The prefix records whether fields were included, for LlExprEvaluateVar.
			_expressions[handle] = (includeFields ? "F" : "V") + expression;
			return handle;
		}

		public object LlExprEvaluateVar(IntPtr handle)
		{
			string expression = _expressions[handle];
			// Evaluates again on every call against the job's current data, after stripping the
			// one-letter prefix. An unknown or freed handle throws KeyNotFoundException.
			return Job.Evaluate(expression.Substring(1), expression[0] == 'F');
		}

		/// <summary>
		/// Freeing an unknown handle does nothing.
		/// </summary>
		public void LlExprFree(IntPtr handle) => _expressions.Remove(handle);
		public string LlExprError() => _exprError;

		public System.Collections.ObjectModel.ReadOnlyCollection<string> LlExprGetUsedVars(string expression, bool includeFields)
		{
			var used = new List<string>();
			foreach (var item in includeFields ? Job.Fields : Job.Variables)
				if (expression.IndexOf(item.Name, StringComparison.OrdinalIgnoreCase) >= 0) used.Add(item.Name);
			return used.AsReadOnly();
		}

		internal NativeExpressionParseResult GetParsedNativeAggregateExpression(string expression) => new NativeExpressionParseResult(expression);

		internal object TryGetCachedNativeAggregateResult(int hash, Func<object> compute)
		{
			// compute runs only on the first miss for a hash; its result, even null, is returned
			// for every later call with that hash.
			if (!_aggregateCache.TryGetValue(hash, out object result))
				_aggregateCache[hash] = result = compute();
			return result;
		}

		#endregion

		#region rtf

		public IntPtr LlRTFCreateObject()
		{
			// Takes the next handle from the counter shared with expressions.
			var handle = (IntPtr)_nextHandle++;
			_rtfObjects[handle] = new RtfEditor();
			return handle;
		}

		public void LlRTFDeleteObject(IntPtr handle) => _rtfObjects.Remove(handle);
		/// <summary>flags: 1 plain text (else RTF), 4 the selection only.</summary>
		public string LlRTFGetText(IntPtr handle, int flags) => _rtfObjects.TryGetValue(handle, out RtfEditor editor) ? editor.GetText((flags & 1) != 0, (flags & 4) != 0) : string.Empty;
		/// <summary>
		/// RTF mode passes flags 0, so the full text comes back as RTF rather than only the
		/// selection.
		/// </summary>
		public string LlRTFGetText(IntPtr handle, LlRTFTextMode textMode, LlRTFContentMode contentMode) => LlRTFGetText(handle, textMode == LlRTFTextMode.Plain ? 1 : 0);
		public void LlRTFSetText(IntPtr handle, string text) => LlRTFSetText(handle, text, 0);
		/// <summary>flags: 4 replaces the selection.</summary>
		public void LlRTFSetText(IntPtr handle, string text, int flags) => _rtfObjects[handle].SetText(text, (flags & 4) != 0);
		/// <summary>
		/// Clipboard.SetText throws ArgumentNullException for an empty string, which is what an
		/// unknown handle yields, and needs an STA thread.
		/// </summary>
		public void LlRTFCopyToClipboard(IntPtr handle) => System.Windows.Forms.Clipboard.SetText(LlRTFGetText(handle, LlRTFTextMode.RTF, LlRTFContentMode.Raw));
		/// <summary>Hosts the engine's editor in the window; the project type and printer are not used by the stand-in's editor.</summary>
		public int LlRTFEditObject(IntPtr handle, IntPtr window, IntPtr printerDC, LlProject projectType, bool modal) => _rtfObjects[handle].Edit(window) ? 0 : LLException.CheckReturn(ReportJob.ErrParameter);
		/// <summary>
		/// Returns the editor's window handle narrowed to int. An unknown handle throws
		/// KeyNotFoundException.
		/// </summary>
		public int LlRTFEditorGetRTFControlHandle(IntPtr handle) => (int)_rtfObjects[handle].Window;
		public void LlRTFEditorInvokeAction(IntPtr handle, int action) { }
		public void LlRTFEditorProhibitAction(IntPtr handle, int action) { }

		/// <summary>The editor reports text and selection changes to the sink (an ILlRtfEventSink's IUnknown; none for IntPtr.Zero).</summary>
		public void LlRTFEditorSetEventSink(IntPtr handle, IntPtr sink)
		{
			// A null sink still replaces both callbacks: they then call nothing, which detaches an
			// earlier sink.
			var events = sink == IntPtr.Zero ? null : (ILlRtfEventSink)System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(sink);
			_rtfObjects[handle].ContentsChanged = () => events?.OnContentsChanged();
			// The sink gets 0 as its first argument and the editor's selection start and end.
			_rtfObjects[handle].SelectionChanged = (start, end) => events?.OnSelectionChanged(0, start, end);
		}

		#endregion

		#region mail

		/// <summary>
		/// Mail jobs are process-wide, keyed by handle, each holding case-insensitive option
		/// strings.
		/// </summary>
		private static readonly Dictionary<IntPtr, Dictionary<string, string>> MailJobs = new Dictionary<IntPtr, Dictionary<string, string>>();

		public static IntPtr LsMailJobOpen(int language)
		{
			lock (MailJobs)
			{
				// Starts at count + 1 and walks up past handles in use. With 1 and 3 open, the
				// count is 2, 3 is taken, so the new job gets 4. Handles are never zero.
				var handle = (IntPtr)(MailJobs.Count + 1);
				while (MailJobs.ContainsKey(handle)) handle += 1;
				MailJobs[handle] = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
				return handle;
			}
		}

		public static void LsMailJobClose(IntPtr job)
		{
			lock (MailJobs) MailJobs.Remove(job);
		}

		public static void LsMailSetOptionString(IntPtr job, string key, string value)
		{
			// Setting an option on an unknown or closed job throws KeyNotFoundException.
			lock (MailJobs) MailJobs[job][key] = value;
		}

		public static int LsMailSendFile(IntPtr job) => LsMailSendFile(job, IntPtr.Zero);

		/// <summary>Sends the mail over the SMTP server the options name (Export.Mail.SMTP.ServerAddress/ServerPort).</summary>
		public static int LsMailSendFile(IntPtr job, IntPtr parentWindow)
		{
			Dictionary<string, string> o;
			lock (MailJobs) o = MailJobs[job];
			string Get(string key) => o.TryGetValue(key, out string v) ? v : null;
			// Without both a server address and a recipient, the code -18 goes through CheckReturn
			// and nothing is sent.
			if (string.IsNullOrEmpty(Get("Export.Mail.SMTP.ServerAddress")) || string.IsNullOrEmpty(Get("Export.Mail.TO")))
				return LLException.CheckReturn(-18);
			// The sender comes from Export.Mail.From, falling back to the SMTP sender address.
			// MailMessage throws ArgumentNullException when both are missing.
			using (var message = new MailMessage(Get("Export.Mail.From") ?? Get("Export.Mail.SMTP.SenderAddress"), Get("Export.Mail.TO")))
			using (var client = new SmtpClient(Get("Export.Mail.SMTP.ServerAddress"), int.TryParse(Get("Export.Mail.SMTP.ServerPort"), out int port) ? port : 25))
			{
				message.Subject = Get("Export.Mail.Subject") ?? string.Empty;
				// The HTML body takes precedence over the plain one, and its presence alone sets
				// IsBodyHtml.
				message.Body = Get("Export.Mail.Body:text/html") ?? Get("Export.Mail.Body") ?? string.Empty;
				message.IsBodyHtml = Get("Export.Mail.Body:text/html") != null;
				// MailAddressCollection.Add accepts several comma-separated addresses in one
				// string.
				if (!string.IsNullOrEmpty(Get("Export.Mail.CC"))) message.CC.Add(Get("Export.Mail.CC"));
				if (!string.IsNullOrEmpty(Get("Export.Mail.BCC"))) message.Bcc.Add(Get("Export.Mail.BCC"));
				// Attachment paths are tab-separated, and empty entries from doubled or trailing
				// tabs are skipped.
				foreach (string file in (Get("Export.Mail.AttachmentList") ?? string.Empty).Split(new[] { '\t' }, StringSplitOptions.RemoveEmptyEntries))
					message.Attachments.Add(new Attachment(file));
				// Sends synchronously; SMTP errors propagate as exceptions rather than a return
				// code.
				client.Send(message);
			}
			return 0;
		}

		#endregion
	}
}
