// Stand-in for the CRM program's automation server (ProgID "cRM.Application"), which can't be had here.
// It answers the late-bound calls of evrilix/src/cRM/COM, with their spellings and shapes (methods vs
// properties, argument counts, case). It holds a demo project in memory (views over tables of records,
// users, appointments, todos, categories) and computes results from that data. Indexes start at 0. It is a trial copy
// without a serial number.
// Values are typed object where the wrappers read them back through ToString. Not runnable here:
// WebElement.IE (Internet Explorer), dialogs and printing (they report false or an empty choice).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Row = System.Collections.Generic.Dictionary<string, object>;

namespace cRM
{
	/// <summary>Objects handed out stay in the process that made them; scripts in other domains get proxies.</summary>
	public abstract class Dispatch : MarshalByRefObject
	{
		public override object InitializeLifetimeService() { return null; }
	}

	/// <summary>An indexed list of objects, as the automation lists are. The members of the generic lists are virtual:
	/// Mono aborts on a call of a non-virtual member of a generic class through a proxy from another domain.</summary>
	public class Items<T> : Dispatch where T : class
	{
		public readonly List<T> List = new List<T>();
		public virtual object Count { get { return List.Count; } }
		public virtual T Item(long index) { return index >= 0 && index < List.Count ? List[(int)index] : null; }
		public virtual bool Remove(long index) { if (Item(index) == null) return false; List.RemoveAt((int)index); return true; }
	}

	/// <summary>A list whose items are also found by name.</summary>
	public class Named<T> : Items<T> where T : class
	{
		private readonly Func<T, string> name;
		public Named(Func<T, string> name) { this.name = name; }
		public virtual T ItemByName(string itemName) { return List.Find(i => name(i) == itemName); }
	}

	[ProgId("cRM.Application")]
	public class Application : Dispatch
	{
		public readonly List<Project> Projects = new List<Project>();
		public readonly Dictionary<string, string> Options = new Dictionary<string, string>(), Ini = new Dictionary<string, string>();
		public readonly List<string> SentMails = new List<string>(), DebugLines = new List<string>();
		private Project current;
		private string waitText;

		public Application() { Projects.Add(new Project(this)); phonemanager = new PhoneManager(this); }

		public object AppDir { get { return AppDomain.CurrentDomain.BaseDirectory; } }
		public object ServerDir { get { return Path.Combine(Path.GetTempPath(), "cRMServer"); } }
		public object TempDir { get { return Path.GetTempPath(); } }
		public object AppTitle { get; set; } = "cRM";
		public object DBServerName { get; set; } = "127.0.0.1";
		public object Edition { get; set; } = 3;
		public object FileVersion { get; set; } = 2300;
		public object ProductVersion { get; set; } = 23;
		public object Version { get; set; } = 23;
		public object MainWindowHandle { get; set; } = 0;
		public object SerialNumber { get; set; } = "";
		public object TrialVersion { get; set; } = true;
		public object UILanguageID { get; set; } = 1031;
		public object timemanagerType { get; set; } = 1;
		public object Visible { get; set; } = true;
		public object ProcessID { get; set; } = (uint)Process.GetCurrentProcess().Id;
		public PhoneManager phonemanager { get; }
		public DialogForm DialogForm { get; } = new DialogForm();

		public Project CurrentProject() { return current; }
		public Application GetcRMByProcessID(uint processID) { return processID.Equals(ProcessID) ? this : null; }

		/// <summary>Opens the project named by its path or name for a user with the right password.</summary>
		public Project Login(string projectPath, string userName, string password)
		{
			Project p = Projects.Find(x => x.FilePath.Equals(projectPath) || x.Name.Equals(projectPath));
			User u = p == null ? null : p.Users.List.Find(x => x.LoginName.Equals(userName) && x.Password == password);
			if (u == null) return null;
			u.IsLoggedIn = true;
			p.CurrentUser = userName;
			return current = p;
		}

		public bool CheckAbortedWaitDlg() { return false; }
		public void StartWaitDlg(string text, bool cancel) { waitText = text; }
		public void SetWaitDlgText(string text) { waitText = text; }
		public void EndWaitDlg() { waitText = null; }
		public string ConvertHTML2PlainText(string input) { return System.Net.WebUtility.HtmlDecode(Regex.Replace(input, "<br */?>", "\n").Replace("</p>", "\n")).Replace("\n", Environment.NewLine).Trim(); }
		public string ConvertPlainText2HTML(string input) { return "<html><body>" + System.Net.WebUtility.HtmlEncode(input).Replace("\r\n", "<br>").Replace("\n", "<br>") + "</body></html>"; }
		public DateTime ConvertLocalToUTCDateTime(DateTime local) { return local.ToUniversalTime(); }
		public DateTime ConvertUTCToLocalDateTime(DateTime utc) { return DateTime.SpecifyKind(utc, DateTimeKind.Utc).ToLocalTime(); }
		public string CreateTempFile(string prefix, string extension, bool autoRemove) { string f = Path.Combine(Path.GetTempPath(), prefix + Guid.NewGuid().ToString("N") + "." + extension.TrimStart('.')); File.WriteAllText(f, ""); return f; }
		public void DebugOutput(string output) { DebugLines.Add(output); }
		public string Encrypt(string input, string key) { return Convert.ToBase64String(Xor(Encoding.UTF8.GetBytes(input), key)); }
		public string Decrypt(string input, string key) { return Encoding.UTF8.GetString(Xor(Convert.FromBase64String(input), key)); }
		private static byte[] Xor(byte[] data, string key) { byte[] k = Encoding.UTF8.GetBytes(key.Length > 0 ? key : " "); return data.Select((b, i) => (byte)(b ^ k[i % k.Length])).ToArray(); }
		public string DialogSelectDir(string title, bool open, string initialPath, long flags) { return ""; }
		public string DialogSelectFile(string title, bool open, string initialPath, string filter, long flags) { return ""; }
		public string GetIniProfileString(string section, string property, string defaultValue, string iniFile) { string v; return Ini.TryGetValue(iniFile + "|" + section + "|" + property, out v) ? v : defaultValue; }
		public void SetIniProfileString(string section, string property, string value, string iniFile) { Ini[iniFile + "|" + section + "|" + property] = value; }
		public string GetOptionString() { return string.Join(";", Options.Select(o => o.Key + "=" + o.Value)); }
		public void SetOptionString(string flag, string value) { Options[flag] = value; }
		public uint GetTickCount() { return (uint)Environment.TickCount; }
		public string GetTimeStamp() { return DateTime.Now.ToString("yyyyMMddHHmmss"); }
		public bool InvokeMenu(long menuID, bool synchron) { return false; }
		public bool SendMail(string address, string subject, string content, string files, long showDialog) { SentMails.Add(address + "|" + subject + "|" + content + "|" + files); return true; }
		public void SetDBConnectInfo(string server, string user, string password, bool windowsAuth, int dbSystem) { DBServerName = server; }
		public void SetDoRestart(string projectToLoadNextTime) { Options["Restart"] = projectToLoadNextTime; }
		public bool FetchGlobalConfigFile(string source, string destination) { return Copy(Path.Combine((string)ServerDir, source), destination); }
		public bool StoreGlobalConfigFile(string file, string localFile) { return Copy(localFile, Path.Combine((string)ServerDir, file)); }
		internal static bool Copy(string from, string to) { if (!File.Exists(from)) return false; Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(to))); File.Copy(from, to, true); return true; }
	}

	public class Project : Dispatch
	{
		internal readonly Application App;
		public Named<ViewConfig> ViewConfigs { get; } = new Named<ViewConfig>(v => v.Name);
		public ListViews ActiveViews { get; } = new ListViews();
		public Users Users { get; }
		public readonly List<Category> CategoryList = new List<Category>();
		public readonly Dictionary<string, string> Properties = new Dictionary<string, string>();
		public CompanyInfo CompanyInfo { get; } = new CompanyInfo();
		public TimeManager timemanager { get; }
		public DocMngr DocMngr { get; }
		public string CurrentUser { get; set; } = "";
		public string Name { get; set; } = "Demo";
		public string FilePath { get; set; } = "/cRM/Demo/Demo.prj";
		public object ProjectDir { get { return Path.GetDirectoryName(FilePath); } }
		public object Title { get; set; } = "Demo project";
		public object Description { get; set; } = "Projekt mit Beispieldaten";
		public object ID { get; set; } = "{DEMO}";
		public object DatabaseName { get; set; } = "cRMDemo";
		public object DBSystemType { get; set; } = 1;
		public object DBSystemVersion { get; set; } = 10;

		/// <summary>The demo data: users, addresses with their documents, categories.</summary>
		public Project(Application app)
		{
			App = app;
			timemanager = new TimeManager(this);
			Users = new Users(this);
			DocMngr = new DocMngr(this);
			Users.List.Add(new User { LoginName = "anna", FirstName = "Anna", LastName = "Adler", Email = "anna@example.com", Password = "a1" });
			Users.List.Add(new User { LoginName = "ben", FirstName = "Ben", LastName = "Berg", Email = "ben@example.com", Password = "b2" });
			ViewConfig addresses = new ViewConfig(this, "Address", "ID", "Company", "City", "Email", "Phone");
			addresses.SortOrders.AddRange(new[] { "Company", "City" });
			addresses.Codes["City"] = new List<string> { "Berlin", "Hamburg", "Köln" };
			addresses.Add("1", "Alpha GmbH", "Berlin", "info@alpha.example", "030 111");
			addresses.Add("2", "Beta AG", "Hamburg", "post@beta.example", "040 222");
			addresses.Add("3", "Gamma KG", "Berlin", "gamma@gamma.example", "030 333");
			addresses.Relations.List.Add(new Relation { Alias = "Documents", FieldName = "ID", ForeignViewName = "Documents", ForeignViewFieldName = "AddressID", RelType = 1 });
			ViewConfigs.List.Add(addresses);
			ViewConfigs.List.Add(new ViewConfig(this, "Documents", "ID", "AddressID", "FileName", "Description", "Content"));
			CategoryList.Add(new Category { ID = "{C1}", Name = "Customer", Symbol = 1 });
			CategoryList.Add(new Category { ID = "{C2}", Name = "Private", Symbol = 2 });
		}

		public ViewConfig Config(string viewName) { return ViewConfigs.List.Find(v => v.Name.Equals(viewName)); }
		public View OpenNewViewByName(string viewName) { return OpenNewViewByName(viewName, ""); }
		public View OpenNewViewByName(string viewName, string initialFilter)
		{
			ViewConfig config = Config(viewName);
			if (config == null) return null;
			View view = new View(this, config.CreateRecordSet(initialFilter));
			ActiveViews.List.Add(view);
			ActiveViews.Active = view;
			return view;
		}
		public View OpenActiveViewByName(string viewName) { return ActiveViews.ItemByName(viewName) ?? OpenNewViewByName(viewName); }
		public string GetGlobalProperty(string name, string defaultValue) { return Get("global|" + name, defaultValue); }
		public void SetGlobalProperty(string name, string value) { Properties["global|" + name] = value; }
		public string GetSessionProperty(string name, string defaultValue) { return Get("session|" + name, defaultValue); }
		public void SetSessionProperty(string name, string value) { Properties["session|" + name] = value; }
		public string GetUserProperty(string name, string defaultValue) { return Get(CurrentUser + "|" + name, defaultValue); }
		public void SetUserProperty(string name, string value) { Properties[CurrentUser + "|" + name] = value; }
		private string Get(string key, string defaultValue) { string v; return Properties.TryGetValue(key, out v) ? v : defaultValue; }
		public bool FetchConfigFile(string source, string destination) { return Application.Copy(Path.Combine((string)ProjectDir, source), destination); }
		public bool StoreConfigFile(string file, string localFile) { return Application.Copy(localFile, Path.Combine((string)ProjectDir, file)); }
		public bool ExecuteScriptByCode(string code) { return false; }
		public bool ExecuteScriptByFilename(string path) { return false; }
		public bool ExecuteWorkflowByFilename(string path) { return false; }
		public bool ExecuteInstantReportByName(string media, string outputFileName, string reportName) { return false; }
		public bool ExecuteInstantReportByName(string media, string outputFileName, string reportName, bool silent) { return false; }
		public bool ExecuteInstantReportByDescription(string media, string outputFileName, string reportName) { return false; }
		public bool ExecuteInstantReportByDescription(string media, string outputFileName, string reportName, bool silent) { return false; }

		/// <summary>The VAT check asks an outside service, which is not reached here.</summary>
		public bool CheckVATID(string id1, string id2, string company, string city, string zip, string street, bool print, ref string date, ref string time, ref string errorCode,
			ref string name, ref string resultCity, ref string resultZip, ref string resultStreet, ref string validFrom, ref string validTo, ref string connectionError, ref string response)
		{
			date = DateTime.Now.ToShortDateString(); time = DateTime.Now.ToShortTimeString(); errorCode = "999"; connectionError = "No connection to the VAT service";
			return false;
		}
	}

	public class ViewConfig : Dispatch
	{
		internal readonly Project Project;
		public readonly List<string> Fields, SortOrders = new List<string>();
		public readonly List<Row> Rows = new List<Row>();
		public readonly Dictionary<string, List<string>> Codes = new Dictionary<string, List<string>>();
		public Named<Relation> Relations { get; } = new Named<Relation>(r => r.Alias.ToString());
		public string Name { get; }
		public string PrimaryKeyFldName { get; }
		public object DBTableName { get { return "t" + Name; } }
		public object FamilyName { get { return Name; } }
		public object FldCount { get { return Fields.Count; } }
		public object SortOrderCount { get { return SortOrders.Count; } }

		public ViewConfig(Project project, string name, params string[] fields) { Project = project; Name = name; Fields = fields.ToList(); PrimaryKeyFldName = fields[0]; }

		public void Add(params object[] values) { Row row = NewRow(); for (int i = 0; i < values.Length; i++) row[Fields[i]] = values[i]; Rows.Add(row); }
		internal Row NewRow() { return Fields.ToDictionary(f => f, f => (object)"", StringComparer.OrdinalIgnoreCase); }
		internal string NextKey() { return (Rows.Select(r => { long k; return long.TryParse(r[PrimaryKeyFldName].ToString(), out k) ? k : 0; }).DefaultIfEmpty(0).Max() + 1).ToString(); }
		public RecordSet CreateRecordSet() { return new RecordSet(this, ""); }
		public RecordSet CreateRecordSet(string initialFilter) { return new RecordSet(this, initialFilter); }
		public Items<string> CodeDefinitions(string fieldName) { Items<string> l = new Items<string>(); List<string> c; if (Codes.TryGetValue(fieldName, out c)) l.List.AddRange(c); return l; }
		public bool FldExists(string name) { return Fields.Contains(name, StringComparer.OrdinalIgnoreCase); }
		public string FldName(long index) { return Fields[(int)index]; }
		public string FldAlias(long index) { return Fields[(int)index]; }
		public string FldAliasByName(string name) { return Fields.First(f => f.Equals(name, StringComparison.OrdinalIgnoreCase)); }
		public long FldLen(long index) { return 255; }
		public long FldDec(long index) { return 0; }
		public long FldType(long index) { return 1; }
		public long FldTypePhys(long index) { return 1; }
		public bool FldReadOnly(long index) { return index == 0; }
		public string SortOrderName(long index) { return SortOrders[(int)index]; }
	}

	public class Relation : Dispatch
	{
		public object Alias { get; set; } = "";
		public object FieldName { get; set; } = "";
		public object ForeignViewName { get; set; } = "";
		public object ForeignViewFieldName { get; set; } = "";
		public object RelType { get; set; } = 0;
	}

	/// <summary>The rows of a view that pass the filter, in sort order, with a current position.</summary>
	public class RecordSet : Dispatch
	{
		internal readonly ViewConfig Config;
		internal List<Row> Rows;
		private int position;
		private long sortOrder;

		public RecordSet(ViewConfig config, string initialFilter) { Config = config; Rows = config.Rows.ToList(); if (!string.IsNullOrEmpty(initialFilter)) SetFilter(initialFilter); Sort(); }

		public object RecCount { get { return Rows.Count; } }
		public object SortOrder { get { return sortOrder; } set { sortOrder = Convert.ToInt64(value); Sort(); } }
		private void Sort() { if (Config.SortOrders.Count > 0) Rows = Rows.OrderBy(r => r[Config.SortOrders[(int)sortOrder]].ToString()).ToList(); position = 0; }

		public Record CurrentRecord() { return position >= 0 && position < Rows.Count ? new Record(this, Rows[position]) : null; }
		public Record CurrentRecordBuffered() { return CurrentRecord(); }
		public Record CurrentRecordSynchronized() { return CurrentRecord(); }
		public Record NewRecord() { return new Record(this, null); }
		public bool MoveFirst() { position = 0; return Rows.Count > 0; }
		public bool MoveLast() { position = Rows.Count - 1; return Rows.Count > 0; }
		public bool MoveNext() { if (position + 1 >= Rows.Count) return false; position++; return true; }
		public bool MovePrevious() { if (position <= 0) return false; position--; return true; }
		public bool DeleteAllRecords() { Config.Rows.RemoveAll(Rows.Contains); Rows.Clear(); return true; }

		/// <summary>searchType 0: equal, 1: begins with, 2: contains. Without useCurrentQuery all rows of the view are searched.</summary>
		private bool Filter(Func<Row, string> value, string contents, long searchType, bool caseSensitive, bool useCurrentQuery)
		{
			StringComparison c = caseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
			Rows = (useCurrentQuery ? Rows : Config.Rows).Where(r => searchType == 0 ? value(r).Equals(contents, c) : searchType == 1 ? value(r).StartsWith(contents, c) : value(r).IndexOf(contents, c) >= 0).ToList();
			Sort();
			return Rows.Count > 0;
		}
		private Func<Row, string> Field(string name) { return r => r[name].ToString(); }
		private string SortField { get { return Config.SortOrders.Count > 0 ? Config.SortOrders[(int)sortOrder] : Config.PrimaryKeyFldName; } }
		public bool SetFilter(string contents) { return SetFilter(contents, false); }
		public bool SetFilter(string contents, bool useCurrentQuery) { return Filter(Field(SortField), contents, 1, false, useCurrentQuery); }
		public bool SetFilterByCurrentSortOrder(string contents, long searchType, long caseSensitive) { return Filter(Field(SortField), contents, searchType, caseSensitive != 0, false); }
		public bool SetFilterByCurrentSortOrder(string contents, long searchType, long caseSensitive, bool useCurrentQuery) { return Filter(Field(SortField), contents, searchType, caseSensitive != 0, useCurrentQuery); }
		public bool SetFilterByFieldName(string field, string contents, long searchType, long caseSensitive) { return Filter(Field(field), contents, searchType, caseSensitive != 0, false); }
		public bool SetFilterByFieldName(string field, string contents, long searchType, long caseSensitive, bool useCurrentQuery) { return Filter(Field(field), contents, searchType, caseSensitive != 0, useCurrentQuery); }
		public bool SetFilterByPrimaryKey(string key) { return Filter(Field(Config.PrimaryKeyFldName), key, 0, true, false); }
		public bool FindRecordByEmail(string email, bool reduce) { return FindRecordByEmail(email, reduce, false); }
		public bool FindRecordByEmail(string email, bool reduce, bool useCurrentQuery) { return Filter(Field("Email"), email, 0, false, useCurrentQuery); }
		public bool FindRecordByPhoneNumber(string number, bool reduce) { return FindRecordByPhoneNumber(number, reduce, false); }
		public bool FindRecordByPhoneNumber(string number, bool reduce, bool useCurrentQuery) { return Filter(r => Regex.Replace(r["Phone"].ToString(), "[^0-9+]", ""), Regex.Replace(number, "[^0-9+]", ""), 0, false, useCurrentQuery); }
		public bool SetFilterByName(string name) { return false; }
		public bool SetFilterByName(string name, bool useCurrentQuery) { return false; }
		public bool SetFilterDirectSQL(string sql) { return false; }
		public bool SetFilterDirectSQL(string sql, bool useCurrentQuery) { return false; }
		public bool RelationalAppend(string name) { return false; }
		/// <summary>The records lack geo coordinates here.</summary>
		public long RecCountWithoutGeoCoordinates(string alias) { return Rows.Count; }
		// Dialogs, printing, mailing, import/export and geo search are not to be had here.
		public Record DialogSelectRecord(params object[] a) { return null; }
		public RecordSet DialogSelectRecordMultiple(params object[] a) { return null; }
		public bool PrintCard(params object[] a) { return false; }
		public bool PrintLabel(params object[] a) { return false; }
		public bool PrintReport(params object[] a) { return false; }
		public bool ExecuteInstantReportByName(params object[] a) { return false; }
		public bool Export(params object[] a) { return false; }
		public bool Import(params object[] a) { return false; }
		public bool Synchronize(params object[] a) { return false; }
		public bool SendBulkMail(params object[] a) { return false; }
		public bool SendMailDialog(params object[] a) { return false; }
		public bool SendMAPIMail(params object[] a) { return false; }
		public bool SetFilterByGeo(params object[] a) { return false; }
		public bool RelationalAppendDirect(params object[] a) { return false; }
	}

	public class Record : Dispatch
	{
		private readonly RecordSet set;
		private Row row;
		private readonly Row values;

		/// <summary>A new record (row null) joins its view on Save.</summary>
		public Record(RecordSet set, Row row) { this.set = set; this.row = row; values = row != null ? new Row(row, StringComparer.OrdinalIgnoreCase) : set.Config.NewRow(); }

		public object Editable { get { return true; } }
		public object Deletable { get { return row != null; } }
		public string GetContentsByName(string field) { return values[field] == null ? "" : values[field].ToString(); }
		public object GetContentsValueByName(string field) { return values[field]; }
		public bool SetContentsByName(string field, string contents) { if (!values.ContainsKey(field)) return false; values[field] = contents; return true; }
		public bool SetContentsValueByName(string field, string contents) { return SetContentsByName(field, contents); }
		public bool SetContentsByNameToNull(string field) { if (!values.ContainsKey(field)) return false; values[field] = null; return true; }
		public bool SetContentsByNameFromFile(string field, string file) { return File.Exists(file) && SetContentsByName(field, File.ReadAllText(file)); }
		public bool GetContentsByNameToFile(string field, string file) { File.WriteAllText(file, GetContentsByName(field)); return true; }
		/// <summary>A formula names fields in brackets, e.g. "[Company], [City]".</summary>
		public string GetContentsByFormula(string formula) { return Regex.Replace(formula, @"\[(\w+)\]", m => GetContentsByName(m.Groups[1].Value)); }
		public object GetContentsValueByFormula(string formula) { return GetContentsByFormula(formula); }
		public bool SetContentsByFormula(string field, string formula) { return SetContentsByName(field, GetContentsByFormula(formula)); }
		public bool SetContentsValueByFormula(string field, object formula) { return SetContentsByFormula(field, formula.ToString()); }
		public bool SaveRecordRef(string file) { if (row == null) return false; File.WriteAllText(file, set.Config.Name + "|" + GetContentsByName(set.Config.PrimaryKeyFldName)); return true; }
		public bool AddToFavorites() { return row != null; }
		public bool AddToHistory() { return row != null; }
		// Printing, mailing and data transfer are not to be had here.
		public bool PrintCard(params object[] a) { return false; }
		public bool PrintLabel(params object[] a) { return false; }
		public bool PrintReport(params object[] a) { return false; }
		public bool SendMailDirect(params object[] a) { return false; }
		public bool SendRecordRef(params object[] a) { return false; }
		public bool SendSingleMail(params object[] a) { return false; }
		public bool SendSingleMailDialog(params object[] a) { return false; }
		public bool TransferData(params object[] a) { return false; }
		public bool Lock() { return row != null; }
		public bool Unlock() { return row != null; }

		public bool Save()
		{
			ViewConfig config = set.Config;
			if (row == null)
			{
				if (string.IsNullOrEmpty(values[config.PrimaryKeyFldName] as string)) values[config.PrimaryKeyFldName] = config.NextKey();
				row = config.NewRow();
				config.Rows.Add(row);
				set.Rows.Add(row);
			}
			foreach (KeyValuePair<string, object> v in values) row[v.Key] = v.Value;
			return true;
		}

		public bool Delete() { if (row == null) return false; set.Config.Rows.Remove(row); set.Rows.Remove(row); row = null; return true; }
		public bool AddToPhoneManager() { set.Config.Project.App.phonemanager.Calls.List.Add(new CallItem(set.Config.Project.App.phonemanager, GetContentsByName("Phone"), GetContentsByName("Company"))); return true; }
		public bool DialNumber(string field) { set.Config.Project.App.phonemanager.Dial(GetContentsByName(field)); return true; }
	}

	public class ListViews : Items<View>
	{
		internal View Active;
		public View ActiveView() { return Active; }
		public View ItemByName(string name) { return List.Find(v => v.Name.Equals(name)); }
		public string ItemByTagID { set { Active = List.Find(v => v.TagID.Equals(value)) ?? Active; } }
		public bool CloseView(long index) { View v = Item(index); if (v != null) v.Close(); return v != null; }
		public bool CloseActiveView() { return Active != null && Active.Close(); }
	}

	public class View : Dispatch
	{
		private readonly Project project;
		private RecordSet set;
		public View(Project project, RecordSet set) { this.project = project; this.set = set; }

		public ViewConfig Config { get { return set.Config; } }
		public string Name { get { return set.Config.Name; } }
		public object TagID { get; set; } = "";
		public object EditMode { get; set; } = false;
		public object Viewmode { get; set; } = 0;
		public object RecCount { get { return set.Config.Rows.Count; } }
		public object FilterRecCount { get { return set.Rows.Count; } }
		public object FilterActive { get { return set.Rows.Count != set.Config.Rows.Count; } }
		public RecordSet CurrentRecordSet() { return set; }
		public RecordSet CurrentRecordSetCopy() { RecordSet copy = new RecordSet(set.Config, ""); copy.Rows = set.Rows.ToList(); return copy; }
		public InputForm CurrentInputForm(long mode) { return new InputForm(set); }
		public bool Activate() { project.ActiveViews.Active = this; return true; }
		public bool Close() { project.ActiveViews.List.Remove(this); if (project.ActiveViews.Active == this) project.ActiveViews.Active = project.ActiveViews.List.LastOrDefault(); return true; }
		public bool StartEditNew() { EditMode = true; return true; }
		public bool Update() { set = new RecordSet(set.Config, ""); return true; }
		public bool FreezeListView(bool mode) { return true; }
		public bool InvokeMenu(long menuID, bool synchron) { return false; }
		public string EditMailTemplate(string template) { return template; }
		public string EditReportTemplate(string template) { return template; }
	}

	/// <summary>The input form of a view shows its current record; each container shows it as well.</summary>
	public class InputForm : Dispatch
	{
		private readonly RecordSet set;
		public InputForm(RecordSet set) { this.set = set; }
		private Record Current { get { return set.CurrentRecord(); } }
		public InputForm Containers() { return this; }
		public InputForm ItemByName(string name) { return this; }
		public Record CurrentRecord() { return Current; }
		public WebElements WebElements() { return new WebElements(); }
		public bool ConvertToLatestVersion() { return true; }
		public string GetContentsByName(string name) { return Current.GetContentsByName(name); }
		public object GetContentsValueByName(string name) { return Current.GetContentsValueByName(name); }
		public bool SetContentsByName(string name, string contents) { Record r = Current; return r.SetContentsByName(name, contents) && r.Save(); }
		public bool SetContentsValueByName(string name, string contents) { return SetContentsByName(name, contents); }
		public bool SetFocusToField(string name, long selectText) { return set.Config.FldExists(name); }
		public bool ShowField(string name) { return set.Config.FldExists(name); }
		public void UpdateAllContainers() { }
	}

	public class WebElements : Dispatch
	{
		public WebElement ItemByName(string id) { return new WebElement { ID = id }; }
	}

	public class WebElement : Dispatch
	{
		public object ID { get; set; }
		public object IE() { throw new NotSupportedException("Internet Explorer is not available here"); }
	}

	public class User : Dispatch
	{
		internal string Password;
		public object AbsenceState { get; set; } = 0;
		public object IsLoggedIn { get; set; } = false;
		public object LoginName { get; set; } = ""; public object FirstName { get; set; } = ""; public object LastName { get; set; } = ""; public object Email { get; set; } = "";
		public object Assistant { get; set; } = ""; public object Department { get; set; } = ""; public object Email2 { get; set; } = ""; public object Fax { get; set; } = ""; public object GroupNames { get; set; } = "Users";
		public object Mobile { get; set; } = ""; public object Phone { get; set; } = ""; public object Phone2 { get; set; } = ""; public object Position { get; set; } = ""; public object Signature { get; set; } = "";
		public object ShortName { get { return LoginName.ToString().ToUpperInvariant(); } }
		public object TimeZone { get; set; } = "W. Europe Standard Time"; public object Title { get; set; } = "";
		public object UserDefined1 { get; set; } = ""; public object UserDefined2 { get; set; } = ""; public object UserDefined3 { get; set; } = ""; public object UserDefined4 { get; set; } = ""; public object UserDefined5 { get; set; } = "";
	}

	public class CompanyInfo : Dispatch
	{
		public object Company { get; set; } = "Demo GmbH"; public object Company2 { get; set; } = ""; public object Company3 { get; set; } = ""; public object Street { get; set; } = "Hauptstr. 1"; public object ZIP { get; set; } = "10115";
		public object City { get; set; } = "Berlin"; public object Country { get; set; } = "DE"; public object Phone { get; set; } = "030 123456"; public object Fax { get; set; } = "030 123457"; public object Email { get; set; } = "info@demo.example";
		public object Internet { get; set; } = "www.demo.example"; public object Bank { get; set; } = "Demobank"; public object BankCode { get; set; } = "10010010"; public object AccountNo { get; set; } = "123456";
		public object IBAN { get; set; } = "DE02100100100006820101"; public object VatID { get; set; } = "DE123456789"; public object Logo { get; set; } = ""; public object Extra1 { get; set; } = ""; public object Extra2 { get; set; } = "";
	}

	public class Users : Named<User>
	{
		private readonly Project project;
		public Users(Project project) : base(u => u.LoginName.ToString()) { this.project = project; }
		public User CurrentUser() { return ItemByName(project.CurrentUser); }
		public object GroupNames { get { return string.Join(";", List.SelectMany(u => u.GroupNames.ToString().Split(';')).Distinct()); } }
		/// <summary>There is no directory service here: no user is added.</summary>
		public long SyncWithActiveDirectory() { return 0; }
	}

	public class OLEError : Dispatch
	{
		public object ErrorCode { get; set; } = 0;
		public object NativeErrorCode { get; set; } = 0;
		public object ErrorText { get; set; } = "";
		internal void Set(long code, string text) { ErrorCode = code; NativeErrorCode = code; ErrorText = text; }
	}

	/// <summary>Appends a file as a record of the view that a relation of the record's view points to.</summary>
	public class DocMngr : Dispatch
	{
		private readonly Project project;
		private readonly OLEError error = new OLEError();
		public DocMngr(Project project) { this.project = project; }
		public OLEError LastError() { return error; }
		public bool AppendFile(Record record, Relation relation, string file, string description) { return AppendFileExt(record, relation, file, description) != null; }
		public Record AppendFileExt(Record record, Relation relation, string file, string description) { return Append(relation, record.GetContentsByName(relation.FieldName.ToString()), file, description); }
		public Record AppendFileExt2(string viewName, string recordID, string relationToken, string file, string description)
		{
			ViewConfig view = project.Config(viewName);
			Relation relation = view == null ? null : view.Relations.ItemByName(relationToken);
			if (relation == null || !view.Rows.Exists(r => r[view.PrimaryKeyFldName].Equals(recordID))) { error.Set(1, "View, record or relation not found"); return null; }
			return Append(relation, recordID, file, description);
		}
		private Record Append(Relation relation, string key, string file, string description)
		{
			if (!File.Exists(file)) { error.Set(2, "File not found: " + file); return null; }
			RecordSet documents = project.Config(relation.ForeignViewName.ToString()).CreateRecordSet();
			Record doc = documents.NewRecord();
			doc.SetContentsByName(relation.ForeignViewFieldName.ToString(), key);
			doc.SetContentsByName("FileName", Path.GetFileName(file));
			doc.SetContentsByName("Description", description);
			doc.SetContentsByName("Content", File.ReadAllText(file));
			doc.Save();
			error.Set(0, "");
			return doc;
		}
	}

	public class PhoneManager : Dispatch
	{
		private readonly Application app;
		public readonly Items<CallItem> Calls = new Items<CallItem>();
		public readonly List<string> SentSms = new List<string>();
		public PhoneManager(Application app) { this.app = app; }
		public Items<CallItem> CallList { get { return Calls; } }
		public void Activate() { }
		/// <summary>A number already in the call list is dialled again; its retries count up.</summary>
		public void Dial(string number)
		{
			CallItem item = Calls.List.Find(c => c.Number.Equals(number));
			if (item == null) Calls.List.Add(item = new CallItem(this, number, ""));
			item.DialRetriesCount = (int)item.DialRetriesCount + 1;
			item.LastInfo = "Dialled " + DateTime.Now.ToString("HH:mm");
		}
		public void SendSMS(string number, string text) { SentSms.Add(number + ": " + text); }
		public bool InvokeMenu(long menuID, object synchron) { return false; }
		internal Record Find(string number)
		{
			Project p = app.CurrentProject();
			RecordSet set = p == null ? null : p.Config("Address").CreateRecordSet();
			return set != null && set.FindRecordByPhoneNumber(number, true) ? set.CurrentRecord() : null;
		}
	}

	public class CallItem : Dispatch
	{
		private readonly PhoneManager manager;
		public CallItem(PhoneManager manager, string number, string info) { this.manager = manager; Number = number; Info = FirstInfo = info; }
		public object Number { get; set; }
		public object Info { get; set; }
		public object FirstInfo { get; set; }
		public object LastInfo { get; set; } = "";
		public object DialRetriesCount { get; set; } = 0;
		public bool GotoRecord() { return manager.Find(Number.ToString()) != null; }
		public void Remove() { manager.Calls.List.Remove(this); }
	}

	public class TimeManager : Dispatch
	{
		private readonly Project project;
		public TimeManager(Project project) { this.project = project; Appointments = new Entries<Appointment>(project); ToDos = new Entries<ToDo>(project); }
		public Entries<Appointment> Appointments { get; }
		public Entries<ToDo> ToDos { get; }
		public object CurrentUser { get { return project.CurrentUser; } }
		public object HostID { get { return project.ID; } }
		public object ActiveView { get; set; } = 0;
		public object ViewDate { get; set; } = DateTime.Today;
		public object Visible { get; set; } = false;
		public object ShowReminder { get; set; } = true;
		public void UpdateViews() { }
	}

	/// <summary>Appointments or todos: Add makes an entry that joins the list on its Save; the filter narrows Item and Count.</summary>
	public class Entries<T> : Dispatch where T : Entry, new()
	{
		private readonly Project project;
		internal readonly List<T> All = new List<T>();
		private Func<T, bool> filter = e => true;
		public Entries(Project project) { this.project = project; }
		private List<T> Shown { get { return All.Where(filter).ToList(); } }
		public virtual object Count { get { return Shown.Count; } }
		public virtual T Add() { T e = new T(); e.Init(project, () => { if (!All.Contains(e)) All.Add(e); }, () => All.Remove(e)); return e; }
		public virtual T Item(long index) { return index >= 0 && index < Shown.Count ? Shown[(int)index] : null; }
		public virtual T ItemByUniqueID(string id) { return All.Find(e => e.UniqueID.Equals(id)); }
		public virtual bool Remove(long index) { T e = Item(index); return e != null && All.Remove(e); }
		public virtual bool RemoveAll() { All.Clear(); return true; }
		/// <summary>filterType 0: all, 1: of the user, 2: of the host record.</summary>
		public virtual bool SetFilter(long filterType, string hostDatabase, object hostRecordID, string userName)
		{
			filter = e => filterType == 0 || (filterType == 1 ? e.User.Equals(userName) : e.HostDatabase.Equals(hostDatabase) && e.HostRecordID.ToString() == hostRecordID.ToString());
			return true;
		}
	}

	public abstract class Entry : Dispatch
	{
		private Action save, remove;
		public Attendees Attendees { get; private set; }
		public Categories Categories { get; private set; }
		public Links Links { get; } = new Links();
		internal void Init(Project project, Action save, Action remove) { this.save = save; this.remove = remove; Attendees = new Attendees(project); Categories = new Categories(project); User = CreationUser = ChangeUser = project.CurrentUser; }
		public object UniqueID { get; } = Guid.NewGuid().ToString("B");
		public object Subject { get; set; } = ""; public object Body { get; set; } = ""; public object BodyPlain { get; set; } = ""; public object Contact { get; set; } = ""; public object User { get; set; } = "";
		public object Start { get; set; } = DateTime.Today; public object End { get; set; } = DateTime.Today; public object CreationDate { get; set; } = DateTime.Now; public object ChangeDate { get; set; } = DateTime.Now; public object TimeStamp { get; set; } = DateTime.Now;
		public object CreationUser { get; set; } = ""; public object ChangeUser { get; set; } = ""; public object ActionID { get; set; } = ""; public object ExtUserData1 { get; set; } = ""; public object ExtUserData2 { get; set; } = "";
		public object HostDatabase { get; set; } = ""; public object HostID { get; set; } = ""; public object HostRecordID { get; set; } = "";
		public object Importance { get; set; } = 1; public object Private { get; set; } = false; public object Reminder { get; set; } = false; public object ReminderMinutesBeforeStart { get; set; } = 15;
		public bool Save() { ChangeDate = DateTime.Now; save(); return true; }
		public bool Remove() { remove(); return true; }
		public bool Display() { return false; }
		public bool Display(bool modal) { return false; }
		public bool ExportAsiCal(string path)
		{
			Func<object, string> d = v => Convert.ToDateTime(v).ToUniversalTime().ToString("yyyyMMdd'T'HHmmss'Z'");
			File.WriteAllText(path, "BEGIN:VCALENDAR\r\nVERSION:2.0\r\nBEGIN:" + (this is ToDo ? "VTODO" : "VEVENT") + "\r\nUID:" + UniqueID + "\r\nSUMMARY:" + Subject + "\r\nDTSTART:" + d(Start) + "\r\n" + (this is ToDo ? "DUE:" : "DTEND:") + d(End) + "\r\nEND:" + (this is ToDo ? "VTODO" : "VEVENT") + "\r\nEND:VCALENDAR\r\n");
			return true;
		}
	}

	public class Appointment : Entry
	{
		public object AllDayEvent { get; set; } = false;
		public object AllDayevent { get { return AllDayEvent; } }
		public object Location { get; set; } = ""; public object ActionData { get; set; } = "";
		public RecurrencePattern RecurrencePattern { get; private set; } = new RecurrencePattern();
		public object IsRecurring { get { return !"0".Equals(RecurrencePattern.RecurrenceType.ToString()); } }
		public bool ClearRecurrencePattern() { RecurrencePattern = new RecurrencePattern(); return true; }
	}

	public class ToDo : Entry
	{
		public object PercentComplete { get; set; } = 0;
	}

	public class RecurrencePattern : Dispatch
	{
		public object RecurrenceType { get; set; } = 0; public object Interval { get; set; } = 1; public object Instance { get; set; } = 0; public object Duration { get; set; } = 0;
		public object DayOfMonth { get; set; } = 0; public object DayOfWeekMask { get; set; } = 0; public object MonthOfYear { get; set; } = 0; public object NoEndDate { get; set; } = true;
		public object StartTime { get; set; } = DateTime.Today; public object EndTime { get; set; } = DateTime.Today; public object PatternStartDate { get; set; } = DateTime.Today; public object PatternEndDate { get; set; } = DateTime.Today;
	}

	public class Attendee : Dispatch
	{
		public object Name { get; set; }
		public object Type { get; set; } = 1;
	}

	/// <summary>Add takes the next project user who is not yet attending (there is no dialog to pick one).</summary>
	public class Attendees : Items<Attendee>
	{
		private readonly Project project;
		public Attendees(Project project) { this.project = project; }
		public Attendee Add() { User u = project.Users.List.Find(x => ItemByName(x.LoginName.ToString()) == null); if (u == null) return null; Attendee a = new Attendee { Name = u.LoginName }; List.Add(a); return a; }
		public Attendee ItemByName(string name) { return List.Find(a => a.Name.Equals(name)); }
		public bool RemoveByName(string name) { return List.Remove(ItemByName(name)); }
	}

	public class Category : Dispatch
	{
		public object ID { get; set; }
		public object Name { get; set; }
		public object Symbol { get; set; }
	}

	/// <summary>Add takes the next category of the project that is not yet assigned.</summary>
	public class Categories : Items<Category>
	{
		private readonly Project project;
		public Categories(Project project) { this.project = project; }
		public Category Add() { Category c = project.CategoryList.Find(x => !List.Contains(x)); if (c != null) List.Add(c); return c; }
		public Category ItemByName(string name) { return List.Find(c => c.Name.Equals(name)); }
	}

	/// <summary>A link as text: project|view|key field|key value|display text.</summary>
	public class Link : Dispatch
	{
		private string[] parts = new string[5];
		public object Project { get { return parts[0] ?? ""; } }
		public object ViewName { get { return parts[1] ?? ""; } }
		public object ViewFamily { get { return parts[1] ?? ""; } }
		public object PrimaryKeyFldName { get { return parts[2] ?? ""; } }
		public object PrimaryKeyFldContent { get { return parts[3] ?? ""; } }
		public object DisplayText { get { return parts[4] ?? ""; } }
		public string GetLinkAsString() { return string.Join("|", parts); }
		public void SetLinkFromString(string link) { parts = (link + "||||").Split('|').Take(5).ToArray(); }
	}

	public class Links : Items<Link>
	{
		public Link NewLink() { return new Link(); }
		public bool Add(Link link) { List.Add(link); return true; }
	}

	/// <summary>A dialog with variables and functions; Click stands for the user pressing a function's button.</summary>
	public class DialogForm : Dispatch, IConnectionPointContainer, IConnectionPoint
	{
		private readonly Dictionary<int, object> sinks = new Dictionary<int, object>();
		public readonly Dictionary<string, object> Variables = new Dictionary<string, object>();
		public readonly List<string> Functions = new List<string>(), ComboboxItems = new List<string>();
		private readonly List<Timer> timers = new List<Timer>();
		public object DialogTitle { get; set; } = ""; public object DLIPath { get; set; } = ""; public object IconPath { get; set; } = "";
		public object HeightInPixel { get; set; } = 300; public object WidthInPixel { get; set; } = 400; public object Sizable { get; set; } = 0; public object SizeToContent { get; set; } = 0;
		public bool Visible { get; private set; }

		public void DefineVariableStart() { Variables.Clear(); }
		public void DefineVariable(string name, long id, string type, long length, long precision, string defaultValue) { Variables[name] = defaultValue; }
		public void DefineFctStart() { Functions.Clear(); }
		public void DefineFct(string name, string tooltip, bool causeCloseDialog, bool causeCallback, long retValOnClose) { if (causeCallback) Functions.Add(name); }
		public long DefineComboboxItems(string field, string items) { ComboboxItems.Add(field + "=" + items); return Variables.ContainsKey(field) ? 0 : -1; }
		public long SetVariableContents(string name, string contents) { if (!Variables.ContainsKey(name)) return -1; Variables[name] = contents; return 0; }
		public long GetVariableContents(string name, ref string contents) { object v; if (!Variables.TryGetValue(name, out v)) return -1; contents = v.ToString(); return 0; }
		public long GetVariableContentsVariant(string name, ref object contents) { return Variables.TryGetValue(name, out contents) ? 0 : -1; }
		public long SetFocusToField(string name, bool selectText) { return Variables.ContainsKey(name) ? 0 : -1; }
		public void AddTimer(string name, long seconds) { timers.Add(new Timer(s => Fire("TimerEvent", name), null, seconds * 1000, seconds * 1000)); }
		public void Show() { Visible = true; }
		public void Close() { Visible = false; timers.ForEach(t => t.Dispose()); timers.Clear(); }
		public void Layout() { }
		public void Update() { }
		public void SetForeground() { }

		/// <summary>The user presses the button of a function defined with a callback.</summary>
		public bool Click(string name) { if (!Visible || !Functions.Contains(name)) return false; Fire("ExecuteFct", name); return true; }
		private void Fire(string eventName, string name) { foreach (object sink in sinks.Values.ToList()) sink.GetType().InvokeMember(eventName, System.Reflection.BindingFlags.InvokeMethod, null, sink, new object[] { name }); }

		public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP) { ppCP = riid == new Guid("BFADB1E0-FEEE-492E-B1DA-F5749AE96BD0") ? this : null; }
		public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotSupportedException(); }
		public void GetConnectionInterface(out Guid pIID) { pIID = new Guid("BFADB1E0-FEEE-492E-B1DA-F5749AE96BD0"); }
		public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) { ppCPC = this; }
		public void Advise(object pUnkSink, out int pdwCookie) { pdwCookie = sinks.Count == 0 ? 1 : sinks.Keys.Max() + 1; sinks[pdwCookie] = pUnkSink; }
		public void Unadvise(int dwCookie) { sinks.Remove(dwCookie); }
		public void EnumConnections(out IEnumConnections ppEnum) { throw new NotSupportedException(); }
	}

	/// <summary>The mail program that hosts a script: the mail at hand and the host's output.</summary>
	public class HostApp : Dispatch
	{
		public readonly List<string> Protocol = new List<string>();
		public readonly StringBuilder Output = new StringBuilder();
		public Mail Mail { get; set; } = new Mail();
		public object StopFurtherAction { get; set; } = false;
		public object Version { get; set; } = 16;
		public void AddProtocolEntry(string entry) { Protocol.Add(entry); }
		public void SetOutputString(string output) { Output.Clear().Append(output); }
		public void SetOutputStringAppend(string output) { Output.Append(output); }
	}

	public class Mail : Dispatch
	{
		public readonly List<string> Forwarded = new List<string>();
		public Items<Attachment> Attachments { get; } = new Items<Attachment>();
		public object Subject { get; set; } = ""; public object BodyMessage { get; set; } = ""; public object Recipients { get; set; } = ""; public object Sender { get; set; } = ""; public object SenderAddressResolved { get; set; } = "";
		public object SendDateTime { get; set; } = DateTime.Now;
		public bool Read { get; private set; }
		public bool Deleted { get; private set; }
		public void SetMarkAsRead() { Read = true; }
		public bool Delete() { return Deleted = true; }
		public bool Forward() { return Forward("WG: " + Subject, ""); }
		public bool Forward(string subject) { return Forward(subject, ""); }
		public bool Forward(string subject, string recipients) { Forwarded.Add(subject + "|" + recipients); return true; }
		public bool SaveAs(string path) { File.WriteAllText(path, "From: " + Sender + "\r\nTo: " + Recipients + "\r\nSubject: " + Subject + "\r\n\r\n" + BodyMessage); return true; }
	}

	public class Attachment : Dispatch
	{
		public object Name { get; set; }
		public string Content = "";
		public bool SaveAs(string path) { File.WriteAllText(path, Content); return true; }
	}

	/// <summary>Runs "DELETE FROM view [WHERE field = 'value']" and "UPDATE view SET field = 'value' [WHERE field = 'value']" on the project's tables.</summary>
	public class SQLShell : Dispatch
	{
		private readonly Project project;
		public OLEError LastError { get; } = new OLEError();
		public SQLShell(Project project) { this.project = project; }

		public long ExecuteCommandRaw(string command)
		{
			Match m = Regex.Match(command.Trim(), @"^(?:DELETE FROM (?<t>\w+)|UPDATE (?<t>\w+) SET (?<sf>\w+)\s*=\s*'(?<sv>[^']*)')(?:\s+WHERE (?<wf>\w+)\s*=\s*'(?<wv>[^']*)')?\s*;?$", RegexOptions.IgnoreCase);
			ViewConfig view = m.Success ? project.Config(m.Groups["t"].Value) : null;
			if (view == null || (m.Groups["sf"].Success && !view.FldExists(m.Groups["sf"].Value)) || (m.Groups["wf"].Success && !view.FldExists(m.Groups["wf"].Value)))
			{
				LastError.Set(-1, m.Success ? "Unknown table or field" : "Syntax error");
				return -1;
			}
			List<Row> rows = view.Rows.Where(r => !m.Groups["wf"].Success || r[m.Groups["wf"].Value].ToString() == m.Groups["wv"].Value).ToList();
			foreach (Row r in rows)
			{
				if (m.Groups["sf"].Success) r[m.Groups["sf"].Value] = m.Groups["sv"].Value; else view.Rows.Remove(r);
			}
			LastError.Set(0, "");
			return rows.Count;
		}
	}
}
