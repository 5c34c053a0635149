// Designer-side support types of the wrapper: windows, actions, properties, workspace.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Forms;

namespace evrilix.ListLabel23
{
	/// <summary>The engine's designer window as an owner for the host's dialogs.</summary>
	public class DesignerWindow : IWin32Window, IDisposable
	{
		/// <summary>
		/// The parameterless form gives a window whose Handle is IntPtr.Zero.
		/// </summary>
		public DesignerWindow() : this(IntPtr.Zero) { }
		public DesignerWindow(IntPtr handle) { Handle = handle; }
		public IntPtr Handle { get; }
		/// <summary>
		/// Dispose does nothing, so the window behind Handle is neither closed nor released by this
		/// wrapper.
		/// </summary>
		public void Dispose() { }
	}

	/// <summary>The engine's preview window as an owner for the host's dialogs.</summary>
	public class ViewerWindow : DesignerWindow
	{
		/// <summary>
		/// This chains to the base parameterless constructor, so a ViewerWindow always has Handle
		/// IntPtr.Zero; no constructor here accepts a handle.
		/// </summary>
		public ViewerWindow() { }
	}

	public delegate void GetActionStateHandler(object sender, GetActionStateEventArgs e);

	/// <summary>
	/// MenuId is fixed at construction, while Text can be changed later.
	/// </summary>
	public class DesignerAction
	{
		public DesignerAction(int menuId, string text) { MenuId = menuId; Text = text; }
		public int MenuId { get; }
		public string Text { get; set; }
		public event EventHandler ExecuteAction;
		public event GetActionStateHandler GetActionState;
		/// <summary>
		/// With no subscribers these calls do nothing; handlers receive the action itself as
		/// sender.
		/// </summary>
		internal void OnExecuteAction(EventArgs e) => ExecuteAction?.Invoke(this, e);
		internal void OnGetActionState(GetActionStateEventArgs e) => GetActionState?.Invoke(this, e);
	}

	public class DesignerActionCollection : Collection<DesignerAction> { }

	public class DesignerProperty
	{
		public DesignerProperty(string name, string value) { Name = name; Value = value; }
		public string Name { get; }
		public string Value { get; set; }
		public DesignerObject Parent { get; set; }
		/// <summary>
		/// MemberwiseClone makes a shallow copy: the clone keeps the same Name and Value strings
		/// and the same Parent reference.
		/// </summary>
		public DesignerProperty Clone() => (DesignerProperty)MemberwiseClone();
	}

	public class DesignerPropertyCollection : Collection<DesignerProperty>
	{
		/// <summary>
		/// The constructor is internal, so each property collection is created inside the assembly
		/// already tied to its DesignerObject.
		/// </summary>
		internal DesignerPropertyCollection(DesignerObject parent) { Parent = parent; }
		internal DesignerObject Parent { get; }
	}

	public enum LlDesignerAction
	{
		/// <summary>
		/// The explicit values are the action numbers exchanged with the engine and must stay as
		/// they are.
		/// </summary>
		LLD_ACTION_NEW = 0x0001, LLD_ACTION_OPEN = 0x0002, LLD_ACTION_SAVE = 0x0003, LLD_ACTION_SAVEAS = 0x0004,
		LLD_ACTION_EXIT = 0x0005, LLD_ACTION_REPORTGALLERY = 0x0006, LLD_ACTION_TEXTEDITOR = 0x0007, LLD_ACTION_COMPOSEREXTERNALFILE = 0x0008
	}

	public sealed class ListLabelDesignerWorkspace
	{
		internal ListLabelDesignerWorkspace(ListLabel parent) { Parent = parent; }
		internal ListLabel Parent { get; }
		/// <summary>
		/// Both lists are get-only, start empty and are never replaced; callers add to or remove
		/// from them directly.
		/// </summary>
		public List<LlDesignerAction> ProhibitedActions { get; } = new List<LlDesignerAction>();
		public List<string> ProhibitedFunctions { get; } = new List<string>();
	}

	/// <summary>Export options keyed by the engine's option string, also settable through LlExportOption.</summary>
	public sealed class ListLabelExportOptions : Dictionary<string, string>
	{
		public ListLabelExportOptions(ListLabel parent) { Parent = parent; }
		internal ListLabel Parent { get; }
		/// <summary>
		/// The enum is translated to its option string and stored through the indexer, so adding
		/// the same option twice overwrites the value instead of throwing as Dictionary.Add would.
		/// </summary>
		public void Add(LlExportOption option, string value) => this[ExportEnumHelper.GetExportOptionString(option)] = value;
		public bool Contains(string key) => ContainsKey(key);
		public bool Contains(LlExportOption option) => ContainsKey(ExportEnumHelper.GetExportOptionString(option));
		public string this[LlExportOption option]
		{
			// The getter goes through the dictionary indexer, so reading an option that was never
			// set throws KeyNotFoundException; check Contains first.
			get => this[ExportEnumHelper.GetExportOptionString(option)];
			set => this[ExportEnumHelper.GetExportOptionString(option)] = value;
		}
	}

	public enum DataBindingMode { None = 0, FixedTables = 1, Eager = 2, DelayLoad = 3 }

	/// <summary>
	/// These values serve as offsets in FileExtensions.GetFileExtension, so changing them changes
	/// which option string is read.
	/// </summary>
	public enum LlFileType { Project = 0, Sketch = 1, PrinterSettings = 2 }

	public enum LlExtensionType { Export = 1 }

	/// <summary>File extensions of the project files per project type, as the engine reports them.</summary>
	public sealed class FileExtensions
	{
		private readonly LlCore _core;
		internal FileExtensions(LlCore core) { _core = core; }

		public string GetFileExtension(LlProject project, LlFileType fileType)
		{
			// Each project type owns three consecutive option-string slots. For example, Card (3)
			// with PrinterSettings (2) gives 5, and any type other than Label or Card starts at 6.
			int baseIndex = project switch { LlProject.Label => 0, LlProject.Card => 3, _ => 6 };
			return _core.LlGetOptionString((LlOptionString)(baseIndex + (int)fileType));
		}
	}

	public sealed class ProjectParameter
	{
		private readonly LlCore _core;
		internal ProjectParameter(LlCore core, string name) { _core = core; Name = name; }
		public string Name { get; }
		public string Contents
		{
			// Every get and set goes straight to the core with no caching, so a read always
			// reflects the current engine value.
			get => _core.LlGetProjectParameter(Name);
			set => _core.LlSetProjectParameter(Name, value);
		}
	}

	public sealed class ProjectParameters
	{
		private readonly LlCore _core;
		internal ProjectParameters(LlCore core) { _core = core; }
		/// <summary>
		/// Each lookup builds a new ProjectParameter, so two lookups of the same name give
		/// different objects backed by the same engine value.
		/// </summary>
		public ProjectParameter this[string name] => new ProjectParameter(_core, name);
		/// <summary>
		/// The enum member's name is prefixed with "LL.", so a member X is looked up as "LL.X".
		/// </summary>
		public ProjectParameter this[LlProjectParameter parameter] => new ProjectParameter(_core, "LL." + parameter);
	}

	internal class resfinder { }

	public enum LlError
	{
		LL_ERR_BAD_JOB_HANDLE = -1, LL_ERR_TASK_ACTIVE = -2, LL_ERR_BAD_OBJECTTYPE = -3, LL_ERR_PRINTING_JOB = -4, LL_ERR_NO_BOX = -5,
		LL_ERR_ALREADY_PRINTING = -6, LL_ERR_NOT_YET_PRINTING = -7, LL_ERR_NO_PROJECT = -10, LL_ERR_NO_PRINTER = -11, LL_ERR_PRINTING = -12,
		LL_ERR_EXPORTING = -13, LL_ERR_NEEDS_VB = -14, LL_ERR_BAD_PRINTER = -15, LL_ERR_NO_PREVIEW_MODE = -16, LL_ERR_NO_PREVIEW_FILES = -17,
		LL_ERR_PARAMETER = -18, LL_ERR_BAD_EXPRESSION = -19, LL_ERR_BAD_EXPRMODE = -20, LL_ERR_NO_TABLE = -21, LL_ERR_CFGNOTFOUND = -22,
		LL_ERR_EXPRESSION = -23, LL_ERR_CFG_BAD_FILE = -24, LL_ERR_BAD_JOBNAME = -25, LL_ERR_NOOBJECT = -26, LL_ERR_UNKNOWN_OBJECT = -27,
		LL_ERR_NO_TABLEOBJECT = -28, LL_ERR_NO_OBJECT = -29, LL_ERR_NO_TEXTOBJECT = -30, LL_ERR_UNKNOWN = -31, LL_ERR_BAD_MODE = -32,
		LL_ERR_CFG_BAD_MODE = -33, LL_ERR_ONLY_WITH_ONE_TABLE = -34, LL_ERR_UNKNOWN_VARIABLE = -35, LL_ERR_UNKNOWN_FIELD = -36,
		LL_ERR_UNKNOWN_SORT_ORDER = -37, LL_ERR_NO_PRINTERCFG = -38, LL_ERR_SAVEPRINTERCFG = -39, LL_ERR_RESERVED = -40,
		LL_ERR_NO_VALID_PAGES = -41, LL_ERR_NOT_IN_HOST_PRINTER_MODE = -42, LL_ERR_NOT_FINISHED = -43, LL_ERR_BUFFER_TOO_SMALL = -44,
		LL_ERR_BAD_CODEPAGE = -45
	}
}
