// Stand-in for the native report engine that the 008 wrapper (LlCore) drives: keeps a job's options and
// defined data, runs the print loop (current table, rows per page, -998 page full, -996 table change) and
// writes real output from the values it was given (see ReportWriter).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ReportEngine
{
	public sealed class ReportItem
	{
		public string Name;
		public string Value;
		public int Type;
	}

	/// <summary>One printed section: the variables at its start and the rows printed in it, page by page.</summary>
	public sealed class ReportSection
	{
		public List<ReportItem> Variables = new List<ReportItem>();
		public List<string> Columns = new List<string>();
		public List<List<string[]>> Pages = new List<List<string[]>> { new List<string[]>() };
		/// <summary>The rows of child tables (printed below their parent row): their table and depth, and each such table's columns.</summary>
		public Dictionary<string[], ChildRow> ChildRows = new Dictionary<string[], ChildRow>();
		public Dictionary<string, List<string>> ChildColumns = new Dictionary<string, List<string>>(StringComparer.OrdinalIgnoreCase);
	}

	/// <summary>A printed row of a child table: the table, and its depth below the root table's row.</summary>
	public sealed class ChildRow
	{
		public string Table;
		public int Level;
	}

	/// <summary>Rows the engine pulls itself (delay-load binding): the table opened last is the open one until it is closed.</summary>
	public interface IReportData
	{
		bool OpenTable(string table);
		/// <summary>Opens the child rows of the open table's current row through a relation; CloseTable returns to the parent table.</summary>
		bool OpenChildTable(string relation);
		/// <summary>The open table's row count; -1 when the table can't count.</summary>
		int RowCount();
		bool MoveNext();
		/// <summary>Defines the current row's fields (for design: the table's schema row).</summary>
		void DefineRow(bool forDesign);
		void CloseTable();
	}

	public sealed class ReportJob
	{
		public const string StaticTable = "LLStaticTable";
		public const int Ok = 0, RepeatData = -998, TableChange = -996;
		public const int ErrBadJob = -1, ErrAlreadyPrinting = -6, ErrNotYetPrinting = -7, ErrExporting = -13,
			ErrParameter = -18, ErrCfgBadFile = -24, ErrNoDestination = -47;
		public const int ModePreview = 0x200, ModeExport = 0x800;
		/// <summary>The print-progress notification; its parameter is the percentage of the root table's rows printed.</summary>
		public const int NotifyPrintProgress = 87;
		public const int RowsPerPage = 50;

		private static readonly Dictionary<int, ReportJob> Jobs = new Dictionary<int, ReportJob>();
		private static int _nextHandle = 1;

		public int Handle { get; private set; }
		public int Language { get; private set; }
		public Dictionary<int, int> Options { get; } = new Dictionary<int, int>();
		public Dictionary<int, string> OptionStrings { get; } = new Dictionary<int, string>();
		public Dictionary<int, int> PrintOptions { get; } = new Dictionary<int, int>();
		public Dictionary<string, string> ExportParameters { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
		public Dictionary<string, string> ProjectParameters { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
		public List<ReportItem> Variables { get; } = new List<ReportItem>();
		public List<ReportItem> Fields { get; } = new List<ReportItem>();
		public List<ReportItem> ChartFields { get; } = new List<ReportItem>();
		public List<string> Tables { get; } = new List<string>();
		public List<string[]> Relations { get; } = new List<string[]>();
		public List<string[]> SortOrders { get; } = new List<string[]>();
		public string MasterTable { get; set; }
		public string FixedPrinterName { get; set; }
		public string ExportTarget { get; set; }
		public IReportData DataSource { get; set; }
		/// <summary>The application's notification callback (message, parameter).</summary>
		public Action<int, int> Notify { get; set; }

		public bool IsPrinting { get; private set; }
		public int ProjectType { get; private set; }
		public string ProjectFile { get; private set; }
		public int Mode { get; private set; }
		public ReportLayout Layout { get; private set; }
		public List<ReportSection> Sections { get; } = new List<ReportSection>();
		public int PageIndex { get; private set; }
		public string CurrentTable => _tableIndex < _rootTables.Count ? _rootTables[_tableIndex] : string.Empty;
		public int RootTableCount => _rootTables.Count;
		public string LastOutputFile { get; private set; }
		/// <summary>The viewer window (PreviewViewer) associated with the job: a preview print is loaded into it.</summary>
		public IntPtr PreviewWindow { get; set; }
		public bool PreviewDeleteOnClose { get; set; }

		private List<string> _rootTables = new List<string>();
		private int _tableIndex;
		private bool _pageFull, _newSection = true;
		private bool _dataDone;

		/// <summary>A table the print loop has open (the root table, and the child tables of its current row), with how far its current row got.</summary>
		private sealed class PrintingTable
		{
			public string Name;
			public List<string[]> Relations;
			public bool HasRow, Printed;
			public int NextRelation;
		}
		private readonly Stack<PrintingTable> _open = new Stack<PrintingTable>();
		private int _rowCount, _rowsPrinted;

		public static ReportJob Open(int language)
		{
			lock (Jobs)
			{
				var job = new ReportJob { Handle = _nextHandle++, Language = language };
				// project, sketch and printer-settings file extensions of labels, cards and lists
				string[] extensions = { "lbl", "lbm", "lbp", "crd", "crm", "crp", "lst", "lsm", "lsp" };
				for (int i = 0; i < extensions.Length; i++) job.OptionStrings[i] = extensions[i];
				Jobs[job.Handle] = job;
				return job;
			}
		}

		public static ReportJob Get(int handle)
		{
			lock (Jobs) return Jobs.TryGetValue(handle, out var job) ? job : null;
		}

		public void Close()
		{
			lock (Jobs) Jobs.Remove(Handle);
		}

		public static string ErrorText(int code) => code switch
		{
			ErrBadJob => "Bad job handle.",
			ErrAlreadyPrinting => "A print job is already running.",
			ErrNotYetPrinting => "No print job has been started.",
			ErrExporting => "The export target is not supported.",
			ErrParameter => "Bad parameter.",
			ErrCfgBadFile => "The layout file is not a layout of this engine.",
			ErrNoDestination => "No export file or path was given.",
			_ => "Report engine error " + code + "."
		};

		private static void Define(List<ReportItem> list, string name, string value, int type)
		{
			var item = list.FirstOrDefault(i => string.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase));
			if (item == null) list.Add(item = new ReportItem { Name = name });
			item.Value = value ?? string.Empty;
			item.Type = type;
		}

		public void DefineVariable(string name, string value, int type) => Define(Variables, name, value, type);
		public void DefineField(string name, string value, int type) => Define(Fields, name, value, type);
		public void DefineChartField(string name, string value, int type) => Define(ChartFields, name, value, type);

		public void AddTable(string name)
		{
			if (!Tables.Contains(name, StringComparer.OrdinalIgnoreCase)) Tables.Add(name);
		}

		/// <summary>True when the layout names the identifier; a trailing * matches every name it starts.</summary>
		private static bool Uses(List<string> names, string name)
		{
			if (names == null) return true;
			if (name.EndsWith("*"))
				return names.Any(n => n.StartsWith(name.TrimEnd('*'), StringComparison.OrdinalIgnoreCase));
			return names.Contains(name, StringComparer.OrdinalIgnoreCase);
		}

		public bool IsFieldUsed(string name) => Uses(Layout?.Columns, name);
		public bool IsVariableUsed(string name) => Uses(Layout?.Variables, name);

		/// <summary>Loads the layout the job is to use: a missing or empty file means "all variables, all fields".</summary>
		public int LoadLayout(string projectFile)
		{
			Layout = null;
			if (string.IsNullOrEmpty(projectFile) || !File.Exists(projectFile) || new FileInfo(projectFile).Length == 0)
				return Ok;
			Layout = ReportLayout.Load(projectFile);
			return Layout == null ? ErrCfgBadFile : Ok;
		}

		public int PrintStart(int projectType, string projectFile, int mode)
		{
			if (IsPrinting) return ErrAlreadyPrinting;
			if (_abortPending) { _abortPending = _aborted = false; return ErrUserAborted; }
			int result = LoadLayout(projectFile);
			if (result != Ok) return result;
			ProjectType = projectType;
			ProjectFile = projectFile;
			Mode = mode;
			Sections.Clear();
			PageIndex = 1;
			LastPage = int.MaxValue;
			_pageFull = false;
			_newSection = true;
			_tableIndex = 0;
			_dataDone = false;
			_open.Clear();
			_rootTables = new List<string>();
			string root = Layout?.Table;
			if (string.IsNullOrEmpty(root)) root = !string.IsNullOrEmpty(MasterTable) ? MasterTable : Tables.FirstOrDefault(t => t != StaticTable);
			if (!string.IsNullOrEmpty(root)) _rootTables.Add(root);
			IsPrinting = true;
			_aborted = false;
			return Ok;
		}

		private ReportSection Current => Sections.LastOrDefault();

		/// <summary>Prints the page's variables: starts a page (or a new section after a reset). Labels print one record per call.</summary>
		public int Print()
		{
			if (!IsPrinting) return NotPrinting(ErrNotYetPrinting);
			bool record = ProjectType != 2;
			if (_newSection || record)
				StartSection(record);
			else if (_pageFull)
			{
				Current.Pages.Add(new List<string[]>());
				PageIndex++;
			}
			_pageFull = false;
			return DataSource != null && ProjectType == 2 ? PrintData() : Ok;
		}

		private void StartSection(bool newPage)
		{
			var section = new ReportSection();
			foreach (var v in Variables.Where(v => IsVariableUsed(v.Name)))
				section.Variables.Add(new ReportItem { Name = v.Name, Value = v.Value, Type = v.Type });
			if (newPage && Current != null)
				PageIndex++;
			Sections.Add(section);
			_newSection = false;
		}

		/// <summary>
		/// With a data source, a list's rows are pulled here, table by table, each row followed by its child rows of every
		/// relation of its table; -998 when the page is full (LlPrint goes on with the next page), -99 after an abort.
		/// </summary>
		private int PrintData()
		{
			while (!_dataDone)
			{
				if (_open.Count == 0)
				{
					string root = CurrentTable;
					if (string.IsNullOrEmpty(root) || !DataSource.OpenTable(root)) { _dataDone = true; break; }
					_open.Push(Opened(root));
					_rowCount = DataSource.RowCount();
					_rowsPrinted = 0;
				}
				var table = _open.Peek();
				if (!table.HasRow)
				{
					if (!DataSource.MoveNext())
					{
						DataSource.CloseTable();
						_open.Pop();
						if (_open.Count > 0) continue;
						int end = PrintFieldsEnd();
						if (end == TableChange) continue;
						_dataDone = true;
						return end;
					}
					DataSource.DefineRow(false);
					table.HasRow = true;
				}
				if (!table.Printed)
				{
					int result = _open.Count == 1 ? PrintFields() : PrintRow(table.Name, _open.Count - 1);
					if (result == ErrUserAborted)
						for (; _open.Count > 0; _open.Pop()) DataSource.CloseTable();
					if (result != Ok) return result;
					table.Printed = true;
					if (_open.Count == 1) Notify?.Invoke(NotifyPrintProgress, _rowCount > 0 ? ++_rowsPrinted * 100 / _rowCount : 0);
				}
				if (table.NextRelation < table.Relations.Count)
				{
					var relation = table.Relations[table.NextRelation++];
					if (IsFieldUsed(relation[0] + ".*") && DataSource.OpenChildTable(relation[2])) _open.Push(Opened(relation[0]));
					continue;
				}
				table.HasRow = table.Printed = false;
				table.NextRelation = 0;
			}
			return Ok;
		}

		/// <summary>An opened table with the relations whose parent it is (each once; none to a table already open above it).</summary>
		private PrintingTable Opened(string name) => new PrintingTable
		{
			Name = name,
			Relations = Relations.Where(r => string.Equals(r[1], name, StringComparison.OrdinalIgnoreCase)
				&& !string.Equals(r[0], name, StringComparison.OrdinalIgnoreCase) && !_open.Any(t => string.Equals(t.Name, r[0], StringComparison.OrdinalIgnoreCase)))
				.GroupBy(r => r[2]).Select(g => g.First()).ToList()
		};

		/// <summary>The tables printed as child rows below a table's rows: the children of its relations, and theirs.</summary>
		private IEnumerable<string> ChildTables(string table, List<string> seen)
		{
			foreach (var r in Relations.Where(r => string.Equals(r[1], table, StringComparison.OrdinalIgnoreCase) && !seen.Contains(r[0], StringComparer.OrdinalIgnoreCase)))
			{
				seen.Add(r[0]);
				yield return r[0];
				foreach (string child in ChildTables(r[0], seen)) yield return child;
			}
		}

		/// <summary>Prints one row of the current fields; -998 when the page is full (the row is kept for the next page).</summary>
		public int PrintFields() => PrintRow(null, 0);

		/// <summary>Prints a row of the root table's columns, or of a child table's columns (below its parent row at the given depth).</summary>
		private int PrintRow(string childTable, int level)
		{
			if (!IsPrinting) return NotPrinting(ErrNotYetPrinting);
			if (Current == null || _newSection) StartSection(false);
			var section = Current;
			if (section.Columns.Count == 0)
			{
				IEnumerable<ReportItem> fields = Fields;
				if (Layout?.Columns != null)
				{
					var children = DataSource == null ? new List<string>() : ChildTables(CurrentTable, new List<string> { CurrentTable }).ToList();
					section.Columns.AddRange(Layout.Columns.Where(c => !children.Any(t => c.StartsWith(t + ".", StringComparison.OrdinalIgnoreCase))));
				}
				else
				{
					string table = CurrentTable;
					if (!string.IsNullOrEmpty(table) && Fields.Any(f => f.Name.StartsWith(table + ".", StringComparison.OrdinalIgnoreCase)))
						fields = Fields.Where(f => f.Name.StartsWith(table + ".", StringComparison.OrdinalIgnoreCase));
					section.Columns.AddRange(fields.Select(f => f.Name));
				}
			}
			var page = section.Pages[section.Pages.Count - 1];
			int capacity = RowsPerPage - (section.Pages.Count == 1 ? section.Variables.Count + 2 : 0);
			if (page.Count >= Math.Max(capacity, 1) || _pageFull)
			{
				_pageFull = true;
				return RepeatData;
			}
			var columns = section.Columns;
			if (childTable != null && !section.ChildColumns.TryGetValue(childTable, out columns))
				section.ChildColumns[childTable] = columns = (Layout?.Columns ?? Fields.Select(f => f.Name))
					.Where(c => c.StartsWith(childTable + ".", StringComparison.OrdinalIgnoreCase)).ToList();
			var row = columns.Select(c => Fields.FirstOrDefault(f => string.Equals(f.Name, c, StringComparison.OrdinalIgnoreCase))?.Value ?? string.Empty).ToArray();
			page.Add(row);
			if (childTable != null) section.ChildRows[row] = new ChildRow { Table = childTable, Level = level };
			return Ok;
		}

		/// <summary>Ends the current table: -996 when another root table follows, else 0.</summary>
		public int PrintFieldsEnd()
		{
			if (!IsPrinting) return NotPrinting(ErrNotYetPrinting);
			if (_tableIndex + 1 < _rootTables.Count)
			{
				_tableIndex++;
				_newSection = true;
				return TableChange;
			}
			return Ok;
		}

		public void ResetProjectState() => _newSection = true;

		public int LastPage { get; set; } = int.MaxValue;

		/// <summary>Stops the print job, or the next one when none runs: its next print call (or PrintEnd) reports the user's abort (-99).</summary>
		public void Abort() { _abortPending = !IsPrinting; _aborted = true; IsPrinting = false; }
		private bool _aborted, _abortPending;
		private const int ErrUserAborted = -99;

		/// <summary>A print call's answer when no job prints: the user's abort (once, to the first call after Abort), else the given code.</summary>
		private int NotPrinting(int code)
		{
			if (!_aborted) return code;
			_aborted = false;
			return ErrUserAborted;
		}

		/// <summary>Ends the job and writes its output: the export file, a printer job, or the preview file.</summary>
		public int PrintEnd(string previewFile)
		{
			if (!IsPrinting) return NotPrinting(Ok);
			IsPrinting = false;
			try
			{
				string title = Layout?.Texts == null ? Layout?.Title : string.Join(" ", Layout.Texts.Select(Text));
				if (string.IsNullOrEmpty(title)) title = string.IsNullOrEmpty(ProjectFile) ? "Report" : Path.GetFileNameWithoutExtension(ProjectFile);
				var writer = new ReportWriter(title, Sections);
				if ((Mode & ModeExport) != 0)
				{
					string target = ExportTarget;
					if (string.IsNullOrEmpty(target)) ExportParameters.TryGetValue("Export.Target", out target);
					ExportParameters.TryGetValue("Export.Path", out string path);
					ExportParameters.TryGetValue("Export.File", out string file);
					if (string.IsNullOrEmpty(file)) return ErrNoDestination;
					string fullPath = Path.Combine(path ?? string.Empty, file);
					if (!writer.Write(target, fullPath)) return ErrExporting;
					LastOutputFile = fullPath;
					// Export.ShowResult "1": the written file is opened by the desktop's opener.
					if (ExportParameters.TryGetValue("Export.ShowResult", out string show) && show == "1")
						System.Diagnostics.Process.Start("xdg-open", "\"" + fullPath + "\"");
				}
				else if ((Mode & ModePreview) != 0)
				{
					string file = string.IsNullOrEmpty(previewFile) ? Path.ChangeExtension(string.IsNullOrEmpty(ProjectFile) ? Path.GetTempFileName() : ProjectFile, ".ll") : previewFile;
					writer.Write("PRV", file);
					LastOutputFile = file;
					if (PreviewWindow != IntPtr.Zero) PreviewViewer.Load(PreviewWindow, file, PreviewDeleteOnClose);
				}
				else
					LastOutputFile = writer.PrintTo(PrinterOf(ProjectFile));
				return Ok;
			}
			catch (IOException)
			{
				return -46;
			}
			catch (UnauthorizedAccessException)
			{
				return -46;
			}
		}

		/// <summary>Shows the designer dialog on the job's data and writes the layout file; -99 when the user cancels.</summary>
		public int DefineLayout(IntPtr owner, string title, int projectType, string projectFile)
		{
			int result = LoadLayout(projectFile);
			if (result != Ok) return result;
			if (DataSource != null)
				foreach (string table in Tables.Where(t => t != StaticTable).ToList())
					if (DataSource.OpenTable(table))
					{
						DataSource.DefineRow(true);
						DataSource.CloseTable();
					}
			var layout = Layout ?? new ReportLayout { Title = Path.GetFileNameWithoutExtension(projectFile) };
			layout.ProjectType = projectType;
			using (var form = new DesignerForm(title, this, layout))
			{
				if (form.ShowDialog() != System.Windows.Forms.DialogResult.OK)
					return -99;
			}
			layout.Save(projectFile);
			Layout = layout;
			return Ok;
		}

		/// <summary>The application's functions (designer functions) expressions may call, by name.</summary>
		public Func<string, object[], object> Functions { get; set; }

		/// <summary>Evaluates an expression over the job's variables (and fields when asked).</summary>
		public object Evaluate(string expression, bool includeFields)
		{
			var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			foreach (var v in Variables) values[v.Name] = v.Value;
			if (includeFields)
				foreach (var f in Fields) values[f.Name] = f.Value;
			return new ExpressionEvaluator(expression, values, Functions).Evaluate();
		}

		private string Text(string expression)
		{
			try { return Convert.ToString(Evaluate(expression, false)); }
			catch (FormatException) { return expression; }
		}

		/// <summary>The project opened for editing through the DOM (LlProjectOpen) and the file it saves to.</summary>
		public DomNode Project { get; private set; }
		public string ProjectPath { get; private set; }

		/// <summary>Opens a project: mode's low bits 0 open, 1 create, 2 create new, 3 open or create (an empty file is no project yet).</summary>
		public int ProjectOpen(int projectType, string path, int mode)
		{
			int fileMode = mode & 0x0F;
			bool exists = !string.IsNullOrEmpty(path) && File.Exists(path) && new FileInfo(path).Length > 0;
			if (fileMode == 0 && !exists) return -22;
			if (fileMode == 2 && exists) return -59;
			var project = fileMode == 1 || !exists ? DomNode.NewProject(projectType) : DomNode.Load(path);
			if (project == null) return ErrCfgBadFile;
			Project = project;
			ProjectPath = path;
			return Ok;
		}

		public int ProjectSave(string path)
		{
			if (Project == null) return -26;
			if (!string.IsNullOrEmpty(path)) ProjectPath = path;
			if (string.IsNullOrEmpty(ProjectPath)) return ErrParameter;
			Project.Save(ProjectPath);
			return Ok;
		}

		public void ProjectClose() => Project = null;

		/// <summary>The printer a project prints on when none is fixed: kept in its printer file (project file + ".printer").</summary>
		public static void SetPrinterInPrinterFile(string projectFile, string printerName) => File.WriteAllText(projectFile + ".printer", printerName);

		private string PrinterOf(string projectFile) =>
			!string.IsNullOrEmpty(FixedPrinterName) || string.IsNullOrEmpty(projectFile) || !File.Exists(projectFile + ".printer")
				? FixedPrinterName : File.ReadAllText(projectFile + ".printer").Trim();

		/// <summary>Job state flags: 1 data source (not kept: it is the caller's object), 2 structure, 4 fonts (none here), 8 project setup.</summary>
		public void SaveState(Stream stream, int flags)
		{
			var writer = new StreamWriter(stream);
			if ((flags & 2) != 0)
			{
				foreach (var v in Variables) writer.WriteLine(string.Join("\t", "V", v.Name, v.Value, v.Type));
				foreach (var f in Fields) writer.WriteLine(string.Join("\t", "F", f.Name, f.Value, f.Type));
				foreach (var t in Tables) writer.WriteLine("T\t" + t);
				foreach (var r in Relations) writer.WriteLine("R\t" + string.Join("\t", r));
			}
			if ((flags & 8) != 0)
			{
				foreach (var o in Options) writer.WriteLine("O\t" + o.Key + "\t" + o.Value);
				foreach (var p in ProjectParameters) writer.WriteLine("P\t" + p.Key + "\t" + p.Value);
			}
			writer.Flush();
		}

		public void RestoreState(Stream stream, int flags)
		{
			var reader = new StreamReader(stream);
			for (string line; (line = reader.ReadLine()) != null;)
			{
				var part = line.Split('\t');
				bool structure = (flags & 2) != 0, setup = (flags & 8) != 0;
				switch (part[0])
				{
					case "V" when structure: DefineVariable(part[1], part[2], int.Parse(part[3])); break;
					case "F" when structure: DefineField(part[1], part[2], int.Parse(part[3])); break;
					case "T" when structure: AddTable(part[1]); break;
					case "R" when structure: Relations.Add(part.Skip(1).ToArray()); break;
					case "O" when setup: Options[int.Parse(part[1])] = int.Parse(part[2]); break;
					case "P" when setup: ProjectParameters[part[1]] = part[2]; break;
				}
			}
		}

		public static int ProjectTypeOf(string file)
		{
			var layout = File.Exists(file) ? ReportLayout.Load(file) : null;
			return layout?.ProjectType ?? -22;
		}
	}
}
