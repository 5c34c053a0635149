/*
 * Declares the numeric codes, flag sets, interop structures and delegate signatures that make up
 * the library's public API surface, plus a few internal constant groups. Nothing here runs: each
 * enum member fixes a number that is passed to or compared with native or library code, so values
 * must stay as written even where they look out of order. Structs carrying IntPtr handles and
 * marshaled bools are laid out sequentially, so their field order is part of their contract. The
 * delegates follow the (sender, e) event pattern, except the storage callback, which takes raw
 * integer and pointer arguments and returns an int.
 */
using System;
using System.Runtime.CompilerServices;
using System.Diagnostics;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Design;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Win32;
namespace evrilix.ListLabel23
{
//Enumerations
	public enum LlObjectType
	{
		/// <summary>
		/// Values jump from 8 to 10 and LLX (11) is declared after Input (12); only the numbers
		/// matter, so members can be reordered but not renumbered.
		/// </summary>
		Marker = 0,
		Text = 1,
		Rectangle = 2,
		Line = 3,
		Barcode = 4,
		Drawing = 5,
		Table = 6,
		Template = 7,
		Ellipse = 8,
		RTF = 10,
		Input = 12,
		LLX = 11
	}

	public enum LlOpenMode
	{
		Read = 0,
		ReadWrite = 1
	}

	public enum LlOption
	{
		/// <summary>
		/// EditorBrowsable(Never) with Browsable(false) hides a member from IntelliSense and from
		/// designer property grids, yet it still compiles and works when written out by hand; the
		/// same pair recurs below.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		NewExpressions = 0,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		OnlyOneTable = 1,
		TableColoring = 2,
		SuperVisor = 3,
		Units = 4,
		TabStops = 5,
		CallbackMask = 6,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		CallbackParameter = 7,
		HelpAvailable = 8,
		SortVariables = 9,
		SupportPagebreak = 10,
		ShowPredefinedVariables = 11,
		UseHostprinter = 13,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		ExtendedEvaluation = 14,
		TabRepresentationCode = 15,
		Metric = 18,
		AddVarsToFields = 19,
		ConvertCRLF = 21,
		Wizard_FileNew = 22,
		ReturnRepresentationCode = 23,
		Preview_Zoom_Percent = 25,
		Preview_RectLeft = 26,
		Preview_RectTop = 27,
		Preview_RectWidth = 28,
		Preview_RectHeight = 29,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		StorageSystem = 30,
		CompressStorage = 31,
		NoParameterCheck = 32,
		NoNoTableCheck = 33,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		DrawFooterLineOnPrint = 34,
		Preview_Zoom_Left = 35,
		Preview_Zoom_Top = 36,
		Preview_Zoom_Width = 37,
		Preview_Zoom_Height = 38,
		SpaceOptimization = 40,
		Realtime = 41,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		AutoMultiPage = 42,
		UseBarcodeSizes = 43,
		MaxRtfVersion = 44,
		VarsCaseSensitive = 46,
		DelayTableHeader = 47,
		EmfResolution = 49,
		SetCreationInfo = 50,
		XlatVarnames = 51,
		/// <summary>
		/// TranslationFlags sits among the 50s but carries 315, so code that relies on ascending
		/// values here would misplace it.
		/// </summary>
		TranslationFlags = 315,
		PhantomspaceRepresentationCode = 54,
		LockNextCharRepresentationCode = 55,
		ExpressionSeparatorRepresentationCode = 56,
		DefaultPrinterInstalled = 57,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		NoFooterPagewrap = 59,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		ImmediateLastpage = 64,
		LCID = 65,
		TextquoteRepresentationCode = 66,
		DefaultDefaultFont = 69,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		Codepage = 70,
		ForceFontCharset = 71,
		CompressRtf = 72,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		AllowLlxExporters = 74,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		Supports_PRNOPSTR_Export = 75,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		DebugFlag = 76,
		SkipReturnAtEndOfRtf = 77,
		InterCharSpacing = 78,
		IncludeFontDescent = 79,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		ResolutioncompatibleTo9x = 80,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		UseChartFields = 81,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		OpenFileDialog_NoPlacesBar = 82,
		SketchColorDepth = 83,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		LLXInterface = 53,
		UIStyle = 99,
		NoFileVersionUpgradeWarning = 100,
		ScalableFontsOnly = 67,
		NoPrintJobSupervision = 106,
		ProhibitUserInteraction = 109,
		EscClosesPreview = 102,
		IncrementalPreview = 135,
		NoPrinterPathCheck = 137,
		SupportHugeStorageFileSystem = 138,
		CalcSumVarsOnPartialLines = 107,
		NoAutoPropertyCorrection = 139,
		DesignerPreviewParameter = 141,
		DesignerExportParameter = 143,
		/// <summary>
		/// Reserved, after these attributes, is an alias with the value 83, shared with
		/// SketchColorDepth. Enum.ToString on 83 may return either name, and a switch cannot list
		/// both as separate cases.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		Reserved = LlOption.SketchColorDepth,
		DesignerPrintSingleThreaded = 144,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		DrillDownParameter = 162,
		RoundingStrategy = 163,
		CalcSumVarsOnInvisibleLines = 58,
		RibbonDefaultEnabledState = 217,
		AllowCombinedCollectingOfDataForCollectionControls = 222,
		SuppressLoadErrorMessages = 223,
		/// <summary>
		/// Three members share a line; 236 is left unnamed between them.
		/// </summary>
		ReportParameterJobParameter = 234, ExpandableRegionsJobParameter = 235, InteractiveSortingJobParameter = 237,
		DataproviderThreadedness = 257,
		ScriptingEngineEnabled = 276,
		ScriptingEngineTimeoutMs = 277,
		ScriptingEngineAutoExecute = 278,
		ProjectBackup = 115,
		PrintedRecordsCount = 280,
		AutoRecoverySaveOptions = 287,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		ForceUniqueReportParameterDisplayValues = 292,
		PreviewScalesRelativeToPhysicalSize = 316,
		TreeviewFilterVisibilityFlags = 318,
		TreeviewFilterMaximumRecursionDepth = 320,
		LLXDataProvider = 400,
		ListLabelSilentMode = 401,
		IgnoreProjectCode = 402,
		LL_OPTION_PROTECTROOTFUNCTIONS = 403,
		LL_OPTION_DESIGNER_NEW_PROJECT_ON_OPEN_ERROR = 404,
	}

	public enum LlOptionString
	{
		/// <summary>
		/// Hex codes: 0xC is 12, and the run continues 13 (ShortDateFormat) through 0x14, which is
		/// 20 (ExportFileList).
		/// </summary>
		LLXPathList = 0xC,
		ShortDateFormat = 0xD, Decimal = 0xE, Thousand = 0xF, Currency = 0x10, Exports_Available = 0x11,
		Exports_Allowed = 0x12,
		DefaultDefaultFont = 0x13, ExportFileList = 0x14,
		/// <summary>
		/// Project file extension codes 0 to 8 form three triples: project, sketch and printer
		/// settings. Label holds 0 to 2, Card 3 to 5 and List 6 to 8, while the description codes
		/// sit at 0x1D to 0x1F.
		/// </summary>
		MailTo = 0x18, MailTo_CC = 0x19, MailTo_BCC = 0x1A, MailTo_Subject = 0x1B, SaveAs_Path = 0x1C, Label_ProjectDescription = 0x1D, Label_ProjectFileExtension = 0, Label_SketchFileExtension = 1, Label_PrinterSettingsFileExtension = 2, Card_ProjectDescription = 0x1E, Card_ProjectFileExtension = 3, Card_SketchFileExtension = 4, Card_PrinterSettingsFileExtension = 5, List_ProjectDescription = 0x1F, List_ProjectFileExtension = 6, List_SketchFileExtension = 7, List_PrinterSettingsFileExtension = 8, LlFile_Description = 0x20, LogFilePath = 0x2B, LicensingInfo = 0x2C,
		ProjectPassword = 0x21, Fax_RecipName = 0x22, Fax_RecipNumber = 0x23, Fax_QueueName = 0x24, Fax_SenderName = 0x25, Fax_SenderCompany = 0x26, Fax_SenderDept = 0x27, PreviewFileName = 0x2E, ExportsAllowedInPreview = 0x2F, HelpFileName = 0x30, NullValue = 0x31, OriginalProjectFileName = 0x33, DefaultDesignScheme = 0x3F, RepresentationBoolTrue = 0x4A, RepresentationBoolFalse = 0x4B,
		LL_OPTIONSTR_PROTECTED_FUNCTIONS = 0x60,
	}

	public enum LlOrientation
	{
		/// <summary>
		/// Numbering starts at 1, so default(LlOrientation) is 0 and matches no named member.
		/// </summary>
		Portrait = 1,
		Landscape = 2
	}

	public struct LlPage
	{
		/// <summary>
		/// A plain C# struct is laid out sequentially by default, so these fields reach native code
		/// in declaration order; inserting or reordering a field changes the layout on both sides.
		/// </summary>
		public int nSize;
		/// <summary>
		/// UnmanagedType.Bool marshals the bool as a 4-byte Win32 BOOL rather than one byte, which
		/// keeps the following handles at their expected offsets.
		/// </summary>
		[MarshalAs(UnmanagedType.Bool)]
		public bool bDesignerPreview;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bPreDraw;
		/// <summary>
		/// IntPtr is pointer-sized: 4 bytes in a 32-bit process and 8 in a 64-bit one, so the
		/// struct size differs between the two.
		/// </summary>
		public IntPtr hRefDC;
		public IntPtr hPaintDC;
	}


	public enum LlParamType
	{
		/// <summary>
		/// All is the sum of the six single-bit types, 1+2+4+8+16+32 = 63, which makes it an OR of
		/// every basic type.
		/// </summary>
		All = 63,
		Double = 1,
		Date = 2,
		String = 4,
		Bool = 8,
		Drawing = 16,
		Barcode = 32,
		/// <summary>
		/// Numeric, DateTime and AllTypes are aliases that share values with Double, Date and All.
		/// </summary>
		Numeric = Double,
		DateTime = Date,
		AllTypes = All,
		/// <summary>
		/// The column and option-string markers start at 0x1000, above the 0x3F type bits, so they
		/// can be ORed with a type without clashing.
		/// </summary>
		Column = 0x1000,
		ColumnAll = 0x2000,
		OptStringCategory = 0x4000,
		OptStringColumn = 0x8000,
	}

	public enum LlPreviewControlCloseMode
	{
		DeleteFile = 0,
		KeepFile = 1
	}

	public enum LlPrintMode
	{
		/// <summary>
		/// Each base mode occupies its own bit: 0x100, 0x200, 0x400 and 0x800.
		/// </summary>
		Normal = 0x100,
		Preview = 0x200,
		/// <summary>
		/// 0x201 is the Preview bit plus 1, so testing for the 0x200 bit matches both Preview and
		/// PreviewControl.
		/// </summary>
		PreviewControl = 0x201,
		File = 0x400,
		Export = 0x0800,
		/// <summary>
		/// MultipleJobs (0x1000) and KeepJob (0x2000) sit above the mode bits and can be ORed onto
		/// a mode, for example Export | KeepJob = 0x2800.
		/// </summary>
		MultipleJobs = 0x1000,
		KeepJob = 0x2000,
		/// <summary>
		/// Printer is an alias for Normal (0x100).
		/// </summary>
		Printer = Normal,
	}

	public enum LlPrintOption
	{
		/// <summary>
		/// Implicit numbering: Copies is 0 and StartPage is 1.
		/// </summary>
		Copies,
		StartPage,
		/// <summary>
		/// Page aliases StartPage at 1, so Offset continues at 2, and numbering runs on through
		/// Dialog_OnlyPrinterCopies at 14.
		/// </summary>
		Page = LlPrintOption.StartPage,
		Offset,
		Copies_Supported,
		Units,
		FirstPage,
		LastPage,
		JobPages,
		PrintOrder,
		PrintOrder_Printer1,
		PrintOrder_Printer2,
		DefaultPrinterInstalled,
		Dialog_DestinationMask,
		Dialog_Destination,
		Dialog_OnlyPrinterCopies,
		/// <summary>
		/// The explicit values 0x16 (22) and 0x12 (18) leave 15 to 17 and 19 to 21 unnamed.
		/// </summary>
		UseMemoryMetafile = 0x16,
		PageIndex = 0x12
	}

	public enum LlPrintOptionString
	{
		/// <summary>
		/// Values run 0 to 3; then PageRanges jumps to 10 and the last two follow as 11 and 12.
		/// </summary>
		Destination_Filename,
		ExportDescription,
		Export,
		PrintJobname,
		PageRanges = 0xA,
		IssueRanges,
		PrintOptionColorMonoStyleMode,
	}

	public enum LlPrinterCmnd
	{
		/// <summary>
		/// The commands run consecutively from 1, ending with SetPhysicalPage at 12.
		/// </summary>
		CreateDC = 1,
		DeleteDC,
		SetOrientation,
		GetOrientation,
		Edit,
		GetDevicename,
		GetDrivername,
		GetPortname,
		ResetDC,
		ComparePrinter,
		GetPhysicalPage,
		SetPhysicalPage
	}

	public enum LlPrinterConfiguration
	{
		Save = 1,
		Restore
	}

	public enum LlPrinterIndex
	{
		/// <summary>
		/// -1 addresses every page, while 0 and 1 pick the first and the following pages.
		/// </summary>
		AllPages = -1,
		FirstPage = 0,
		FollowingPages = 1,
		/// <summary>
		/// The region indexes start at 100, so the nth region is 99 + n; FifthRegion is 104 and
		/// TenthRegion is 109.
		/// </summary>
		FirstRegion = 100,
		SecondRegion = 101,
		ThirdRegion = 102,
		FourthRegion = 103,
		FifthRegion = 104,
		SixthRegion = 105,
		SeventhRegion = 106,
		EigthRegion = 107,
		NinthRegion = 108,
		TenthRegion = 109
	}

	public enum LlPrintorder
	{
		Horizontal_LTRB = 0,
		Vertical_LTRB = 1,
		Horizontal_RBLT = 2,
		Vertical_RBLT = 3
	}

	
	public enum LlProject
	{
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		Unknown = 0,
		/// <summary>
		/// The base project kinds use the low four bits, values 0 to 6.
		/// </summary>
		Label = 1,
		List = 2,
		Card = 3,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		TableOfContents = 4,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		Index = 5,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		ReverseSide = 6,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		FileAlsoNew = 0x8000,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		NoNameInTitle = 0x0800,
		[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
		CreatePartsFromProject = 0x4000,
		/// <summary>
		/// Type_Mask keeps only those low bits: List | FileAlsoNew = 0x8002, and 0x8002 &amp;
		/// 0x000F = 2, which is List.
		/// </summary>
		Type_Mask = 0x000F,
		/// <summary>
		/// 0x1000 and 0x2000 complete the flag bits above the mask, alongside 0x0800, 0x4000 and
		/// 0x8000.
		/// </summary>
		LL_PROJECT_INITIAL_AUTOMODE_SELECTION = 0x1000,
		CallbackDesigner = 0x2000,
	}

	/// <summary>
	/// Hidden as a whole type; its three values run 0 to 2.
	/// </summary>
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
	public enum LlProjectLoadType
	{
		DesignOrDOM = 0,
		Import = 1,
		ImportTemplate = 2
	}

	public enum LlProjectParameter
	{
		/// <summary>
		/// The members are numbered implicitly from 0, so FaxQueue is 0, MailTo is 7 and
		/// SaveAsShowResult is 26; inserting a member shifts every later value.
		/// </summary>
		FaxQueue,
		FaxRecipNumber,
		FaxRecipName,
		FaxSenderName,
		FaxSenderCompany,
		FaxSenderDepartment,
		FaxSenderBillingCode,
		MailTo,
		MailCC,
		MailBCC,
		MailFrom,
		MailReplyTo,
		MailSubject,
		MinPageCount,
		ProjectDescription,
		SlideShowXformID,
		ActiveLayout,
		IssueCount,
		SingleFileDrilldown,
		PageCondition,
		PrintJobLanguage,
		SortOrderID,
		SaveAsFormat,
		SaveAsFilename,
		SaveAsShowDialog,
		SaveAsNoSaveQuery,
		SaveAsShowResult
	}

	public enum LlProjectParameterCategory
	{
		/// <summary>
		/// These values match the low category bits of LlProjectParameterFlag: User 0, Fax 1, Mail
		/// 2 and Internal 4.
		/// </summary>
		User = 0x00,
		Mail = 0x02,
		Fax = 0x01,
		Internal = 0x04
	}

	[Flags]
	public enum LlProjectParameterFlag
	{
		/// <summary>
		/// Public, Formula, Global and User are all 0. Enum.HasFlag returns true for a zero flag,
		/// so to test for them, check that the opposite bit is clear instead.
		/// </summary>
		Public = 0x00 << 30,
		Private = 0x01 << 30,
		Formula = 0x00 << 29,
		Value = 0x01 << 29,
		Global = 0x00 << 28,
		Local = 0x01 << 28,
		User = 0x00,
		Fax = 0x01,
		Mail = 0x02,
		/// <summary>
		/// SaveDefault is bit 16 (0x10000); the bits in between are unnamed. A combined example:
		/// Private | Value | Local | Mail = 0x40000000 | 0x20000000 | 0x10000000 | 0x2 =
		/// 0x70000002.
		/// </summary>
		SaveDefault = 0x01 << 16,
		Internal = 0x04,
		/// <summary>
		/// Text has the same value as Value, bit 29, so the two cannot be told apart.
		/// </summary>
		Text = 0x01 << 29,
	}

	public enum LlProjectParameterScope
	{
		/// <summary>
		/// Mirrors bit 28 of LlProjectParameterFlag, so a scope value can be ORed directly into a
		/// flag value.
		/// </summary>
		Local = 0x01 << 28,
		Global = 0x00 << 28
	}

	public enum LlProjectParameterType
	{
		/// <summary>
		/// Mirrors bit 29 of LlProjectParameterFlag.
		/// </summary>
		Value = 0x01 << 29,
		Formula = 0x00 << 29
	}

	public enum LlProjectParameterVisibility
	{
		/// <summary>
		/// Mirrors bit 30 of LlProjectParameterFlag; 1 &lt;&lt; 30 is 0x40000000, the highest bit
		/// that still fits a positive int.
		/// </summary>
		Private = 0x01 << 30,
		Public = 0x00 << 30
	}

#pragma warning disable 0169, 0649
	public struct LlProjectStruct
	{
		public int nSize; // set to sizeof(LL_PROJECT_STRUCT)
		[MarshalAs(UnmanagedType.Bool)]
		public bool bDesignerPreview; //show preview or data display
		[MarshalAs(UnmanagedType.Bool)]
		public bool bPreDraw; //draw under standard drawing
		public IntPtr hRefDC;
		public IntPtr hPaintDC;
		public RECT rcPaint; //paint rectangle use GetClipBox or GetUpdateRect to get the rect to paint
	}
#pragma warning restore 0169, 0649

	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Never), System.ComponentModel.Browsable(false)]
	public enum LlQueryObjectAllowedTypes
	{
		/// <summary>
		/// Unknown is -1, so 0 is unnamed here as well.
		/// </summary>
		Unknown = -1,
		LLX = 1
	}

	public enum LlRTFContentMode
	{
		Raw,
		Evaluated
	}

	public enum LlRTFEditorAction
	{
		/// <summary>
		/// Implicit numbering: Italic is 143, Underline 144 and Strikeout 145, then AlignLeft takes
		/// 146.
		/// </summary>
		Boldface = 142,
		Italic,
		Underline,
		Strikeout,
		Superscript = 151,
		Subscript,
		AlignLeft = 146,
		AlignCenter = 148,
		AlignRight = 147,
		AlignJustify = 169,
		Color = 150,
		/// <summary>
		/// DecrementOffset follows at 154.
		/// </summary>
		IncrementOffset = 153,
		DecrementOffset,
		LineSpacing = 170,
		Enumeration = 149,
		Paste = 81,
		Undo = 82,
		Redo = 767,
		/// <summary>
		/// 0xA8 is 168, between AlignJustify (169) and the values below it.
		/// </summary>
		FormulaWizard = 0xA8,
		InsertOLEObject = 268,
		WYSIWYG = 67
	}

	public enum LlRTFPrintState
	{
		Pending,
		Finished
	}

	public enum LlRTFTextMode
	{
		RTF,
		Plain
	}

	/// <summary>
	/// Standard is 0, so HasFlag(Standard) is true for any value, and only ForceDefaultValues can
	/// be tested meaningfully.
	/// </summary>
	[Flags]
	public enum LlSetPrinterInPrinterFileModes
	{
		Standard = 0x00,
		ForceDefaultValues = 0x8000
	}

	/// <summary>
	/// If an instance is passed to native code as a function pointer, the managed side must keep a
	/// reference to it so the garbage collector does not collect it while native code can still
	/// call back.
	/// </summary>
	public delegate int LlStgsysCallbackHandler(short nMsg, IntPtr lParam, IntPtr lUserParam);

	public enum LlStgsysOption
	{
		/// <summary>
		/// Implicit numbering continues from each explicit value: BoxType is 201, Units jumps to
		/// 203, and PrinterCount, IsStorage and EmfResolution follow as 204, 205 and 206.
		/// </summary>
		Has16BitPages = 200,
		BoxType,
		Units = 203,
		PrinterCount,
		IsStorage,
		EmfResolution,
		/// <summary>
		/// PageNumber restarts at 0, so Copies is 1 and Orientation is 2.
		/// </summary>
		PageNumber = 0,
		Copies,
		Orientation,
		IssueIndex = 18,
		StartNewJob = 19,
		/// <summary>
		/// StartNewSheet is 17, declared after 18 and 19; each of the three is explicit, so
		/// declaration order does not affect them.
		/// </summary>
		StartNewSheet = 17,
		PhysicalPage = 3,
		/// <summary>
		/// From 4 the printer metrics count up implicitly, so PixelsPerInch_Y is 11.
		/// </summary>
		Printer_PixelsOffset_X = 4,
		Printer_PixelsOffset_Y,
		Printer_Pixels_X,
		Printer_Pixels_Y,
		Printer_PhysicalPages_X,
		Printer_PhysicalPages_Y,
		Printer_PixelsPerInch_X,
		Printer_PixelsPerInch_Y,
		/// <summary>
		/// PaperType is 13 and PaperSize_X and _Y follow as 14 and 15; PrinterIndex fills 12 on the
		/// next explicit line.
		/// </summary>
		Printer_PaperType = 13,
		Printer_PaperSize_X,
		Printer_PaperSize_Y,
		PrinterIndex = 12,
		/// <summary>
		/// The string-valued options run from 100 (0x64) to 0x6D (109).
		/// </summary>
		ProjectName = 100,
		JobName = 0x65,
		PrinterName = 0x66,
		/// <summary>
		/// Follows PrinterName, so a switch can hold both as separate cases.
		/// </summary>
		PrinterDevice = 0x67,
		PrinterPort = 0x68,
		UserValue = 0x69,
		Creation = 0x6A,
		Creation_Application = 0x6B,
		Creation_Dll = 0x6C,
		Creation_User = 0x6D,
		/// <summary>
		/// 0x7A is 122.
		/// </summary>
		GetDevmode = 0x7A
	}

	[Flags]
	public enum LlStgsysPrintFlag
	{
		/// <summary>
		/// Empty is 0, the value with no flag set.
		/// </summary>
		Empty = 0x00000000,
		Fit = 0x00000001,
		StackedCopies = 0x00000002,
		TryPrinterCopies = 0x00000004,
		ShowDialog = 0x00000008,
		Meter = 0x00000010,
		AbortTableMeter = 0x00000020,
		/// <summary>
		/// MeterMask (0x70) spans Meter (0x10), AbortTableMeter (0x20) and the unnamed bit 0x40, so
		/// flags &amp; MeterMask extracts the meter settings together.
		/// </summary>
		MeterMask = 0x00000070,
		UseDefPrinterIfNull = 0x00000080,
		/// <summary>
		/// The Ignore flags use bits 16 to 19, leaving 0x100 to 0x8000 unnamed.
		/// </summary>
		IgnoreProjectTray = 0x00010000,
		IgnoreProjectDuplex = 0x00020000,
		IgnoreProjectCollation = 0x00040000,
		IgnoreProjectExtraData = 0x00080000
	}

	public enum LlStorageSystem
	{
		MultipleFiles = 0x00,
		SingleFile = 0x01
	}

	public enum LlTabStop
	{
		Delete,
		Expand
	}

	public enum LlTableColoring
	{
		ListLabel,
		Program,
		DontCare
	}

	public enum LlTableFieldType
	{
		Header,
		Body,
		Footer,
		Fill,
		GroupHeader,
		GroupFooter,
	}

	public struct LlTableLine
	{
		/// <summary>
		/// Field order defines the native layout; nSize comes first, as in the other sized structs
		/// in this file.
		/// </summary>
		public int nSize; //size of this structure
		public int nType; //one of LL_TABLE line types, passed out from list&label
		public IntPtr hRefDC;
		public IntPtr hPaintDC;
		public RECT rcPaint; //paint rectangle use GetClipBox or GetUpdateRect to get the rect to paint
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int", Justification = "Dont touch!")]
		public int nPageLine; //the printed line in the "current" page
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int", Justification = "Dont touch!")]
		public int nLine; //for tablebody: number of data record. else: -1.
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int", Justification = "Dont touch!")]
		public int nLineDef; // line in table_lines_x array
		/// <summary>
		/// Marshaled as a 4-byte BOOL, which keeps rcSpacing at its expected offset.
		/// </summary>
		[MarshalAs(UnmanagedType.Bool)]
		public bool bZebra; //for tablebody: true if it should shown in zebra manner
		public RECT rcSpacing; //margins of line
	}

	/// <summary>
	/// The same six values, 0 to 5, as LlTableFieldType.
	/// </summary>
	public enum LlTableLineType
	{
		Header,
		Body,
		Footer,
		Fill,
		GroupHeader,
		GroupFooter,
	}

	

	/// <summary>
	/// Single-bit options that can be combined; None is 0.
	/// </summary>
	[Flags]
	public enum LlTableOptions
	{
		None = 0,
		SupportsAdvancedSorting = 1,
		SupportsAdvancedFiltering = 2,
		OnlyFor1To1Relations = 4,
	}

	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "CCITT", Justification = "Correct spelled as conforming to the standard.")]
	public enum LlTiffCompressionType
	{
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "None", Justification = "It is correctly a 'None' and not an object.")]
		None = 0,
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", Justification = "Correct spelled as conforming to the standard.")]
		CCITTRLE = 1,
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", Justification = "Correct spelled as conforming to the standard.")]
		CCITT3 = 2,
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", Justification = "Correct spelled as conforming to the standard.")]
		CCITT4 = 3,
		JPEG = 4,
		ZIP = 5,
		LZW = 6
	}

	/// <summary>
	/// Sequential layout: the int and handle fields alternate, so on 64-bit, padding follows each
	/// int that comes before an IntPtr.
	/// </summary>
	public struct LlToolbar
	{
		public int nSize;
		public IntPtr hWnd;
		public int nType;
		public IntPtr hMenu;
		public int nParam;
	}

	public enum LlTranslationFlags
	{
		/// <summary>
		/// Default is 3, which is Load | Save, even though the enum is not marked Flags.
		/// </summary>
		Default = 3,
		Load = 1,
		Save = 2
	}

	public enum LlUIStyle
	{
		Standard = 0x00, OfficeXP = 0x01, Office2003 = 0x02
	}

	public enum LlUnits
	{
		/// <summary>
		/// The values are not in unit order: 1/10 mm is 0 and 1/1000 mm is 6, so compare units by
		/// name, never by magnitude.
		/// </summary>
		Millimeter_1_1000 = 6,
		Millimeter_1_100 = 5,
		Millimeter_1_10 = 0,
		Inch_1_100 = 1,
		Inch_1_1000 =2,
		SysDefault = 3,
		SysDefaultLoRes = 4,
		SysDefaultHiRes = 7
	}

	public enum LlVersion
	{
		/// <summary>
		/// Implicit numbering from 1 gives Minor 2, SerialNumber_LO 3, SerialNumber_HI 4 and
		/// OEM_Number 5.
		/// </summary>
		Major = 1, Minor, SerialNumber_LO, SerialNumber_HI, OEM_Number
	}

	public enum LlViewerAction
	{
		/// <summary>
		/// Action codes are explicit and not in declaration order; the zoom actions 100 and 101
		/// come before the page actions.
		/// </summary>
		FirstPage = 102,
		LastPage = 103,
		PreviousPage = 104,
		NextPage = 105,
		ZoomTimes2 = 100,
		ZoomRevert = 101,
		ZoomFit = 108,
		/// <summary>
		/// Prints current page
		/// </summary>
		PrintPage = 112,
		/// <summary>
		/// Prints all pages
		/// </summary>
		PrintPagerange = 113,
		SendTo = 115,
		SaveAs = 116,
		Fax = 117,
		/// <summary>
		/// Exit (114) is declared after SendTo (115) and Fax (117).
		/// </summary>
		Exit = 114,
		PageCombo = 124,
		ZoomCombo = 125,
		SlideshowMode = 126,
		MouseModeZoom = 127,
		MouseModeMove = 128,
		SearchTextEdit = 121,
		Search = 118,
		SearchNext = 119,
		SearchOptions = 122
	}

	public enum LlViewerButtonState
	{
		/// <summary>
		/// Enabled is 1 and Disabled follows as 2, while Hidden is -1; 0 is unnamed.
		/// </summary>
		Enabled = 1,
		Disabled,
		Hidden = -1
	}

	public enum LlViewerPrintEvent
	{
		/// <summary>
		/// Page and End follow Start as 100 and 101.
		/// </summary>
		Start = 99,
		Page,
		End
	}

	public enum LlZoomMode
	{
		/// <summary>
		/// Percentage follows as 1.
		/// </summary>
		Factor = 0,
		Percentage
	}

	/// <summary>
	/// Predefined zoom values for <see cref="LlZoomMode.Percentage"/> mode
	/// </summary>
	public enum LlZoomPredefined
	{
		/// <summary>
		/// PageWidth is negative, so it cannot be mistaken for an ordinary percentage, while
		/// CompletePage shares the value 100.
		/// </summary>
		PageWidth = -100,
		CompletePage = 100
	}

	/// <summary>
	/// Option codes that are internal to the assembly. DeviceResulutionY (9) pairs with
	/// DeviceResolutionX (8).
	/// </summary>
	internal enum LlxObjectOptions
	{
		Language = 1,
		Debug = 2,
		CatchWidth = 3,
		UsableInCell = 4,
		UsableAsObject = 5,
		Placement = 6,
		HLibrary = 7,
		DeviceResolutionX = 8,
		DeviceResulutionY = 9,
		IsChartingObject = 10,
		HelpID = 11,
		AutoSortAXIS = 12,
		PrinterDC = 13,
		ChangesDC = 14,
		/// <summary>
		/// The later values are explicit and out of order: 25, 26, 18, 28, 20.
		/// </summary>
		WantsExportFormat = 25,
		UsableInStaticCell = 26,
		SupportsVarsize = 18,
		HasNoDialog = 28,
		PageIsOutOfPrintingRange = 20
	}

	public enum LogCategory
	{
		/// <summary>
		/// Implicit numbering from 0 makes API 1 and Application 23; inserting a member shifts
		/// every later category.
		/// </summary>
		Unknown = 0,
		API,
		Printer,
		Licensing,
		Net,
		Mail,
		/// <summary>
		/// Log entries for logging the sophisticated conversion between native and SQL-based expressions or data type/fields
		/// </summary>
		Native2SqlTranslation,
		Notification,
		SystemInfo,
		DOM,
		DataProvider,
		Storage,
		ObjectStates,
		Export,
		Webdesigner,
		LlCore,
		Repository,
		TableAccess,
		Controller,
		TraceCaching,
		WebDesignerDataProvider,
		Exception,
		OperativeData,
		Application
	}

	public enum LogLevels
	{
		/// <summary>
		/// The levels rise with severity from 1 to 4, so a threshold can be checked numerically,
		/// for example level &gt;= LogLevels.Warning.
		/// </summary>
		Debug = 1,
		Info,
		Warning,
		Error
	}

	public enum LsMailConfigurationFlags
	{
		/// <summary>
		/// Distinct bits 1, 2 and 4, so they can be ORed, although the enum carries no Flags
		/// attribute.
		/// </summary>
		Global = 0x0001,
		User = 0x0002,
		Provider = 0x0004
	}

	/// <summary>
	/// The handler delegates below share the (object sender, XxxEventArgs e) event signature.
	/// </summary>
	public delegate void ModifyMenuHandler(object sender, ModifyMenuEventArgs e);

	public delegate void NotifyFrameHandleHandler(object sender, NotifyFrameHandleEventArgs e);

	public enum NotifyProgressEventType
	{
		DataInitialization = 0,
		PrintProgress = 1
	}

	public delegate void NotifyProgressHandler(object sender, NotifyProgressEventArgs e);

	public delegate void ParameterAutoCompleteHandler(object sender, ParameterAutoCompleteEventArgs e);

	/// <summary>
	/// Pack = 1 removes any padding, but two ints already total 8 bytes without gaps, so the layout
	/// is x followed by y.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1)]
	public struct PointInt
	{
		public int x;
		public int y;
	}

	public delegate void PostCloneDesignerObjectHandler(object sender, PostCloneDesignerObjectEventArgs e);

	public delegate void PrintJobInfoHandler(object sender, PrintJobInfoEventArgs e);

	public delegate void PrintStartDesignerObjectHandler(object sender, EventArgs e);

	public delegate void ProjectLoadedHandler(object sender, EventArgs e);

	public enum ReportParameterControlType
	{
		Text,
		Date,
		BoolYesNo,
		BoolTrueFalse,
		DateWithTime
	}

	public enum ReportParameterSourceMode
	{
		Database,
		Choice,
		EditableText
	}

	public enum ReportParameterSourceType
	{
		Text,
		Numeric,
		Date,
		Boolean
	}

	public enum ReportParametersCollectedReturnType
	{
		/// <summary>
		/// Aborted is -99 and CheckConsistency is -998; only Continue is 0.
		/// </summary>
		Aborted = -99,
		CheckConsistency = -998,
		Continue = 0
	}

	public delegate void ResetPrintStateDesignerObjectHandler(object sender, EventArgs e);


	public delegate void SaveFilenameHandler(object sender, SaveFilenameEventArgs e);

	public delegate void SelectMenuHandler(object sender, SelectMenuEventArgs e);

	public delegate void SetOptionStringHandler(object sender, SetOptionStringEventArgs e);

	public delegate void ShowHelpHandler(object sender, ShowHelpEventArgs e);

	/// <summary>
	/// Holds only const strings, which are baked into each use site at compile time; the struct has
	/// no instance fields.
	/// </summary>
	internal struct ShowInfoControl
	{
		public const string baseRegistryKey = "Software\\evrilix\\List & Label\\.NET Component";
		public const string keyListLabel = "ListLabelShowInfoDialog";
		public const string keyListLabelDesigner = "ListLabelDesignerControlShowInfoDialog";
	}

#pragma warning disable 1591
	enum Strings
	{
		IDS_NATIVESQLAGGREGATES_GROUPNAME = 3830,
		IDS_NATIVESQLAGGREGATES_PARAMETER1_DESCRIPTION = 3831,
		IDS_NATIVESQLAGGREGATES_PARAMETER2_DESCRIPTION = 3832,
		IDS_NATIVESQLAGGREGATES_PARAMETER3_DESCRIPTION = 3833,
		IDS_NATIVESQLAGGREGATES_AVG_DESCRIPTION = 3834,
		IDS_NATIVESQLAGGREGATES_COUNT_DESCRIPTION = 3835,
		IDS_NATIVESQLAGGREGATES_MAX_DESCRIPTION = 3836,
		IDS_NATIVESQLAGGREGATES_MIN_DESCRIPTION = 3837,
		IDS_NATIVESQLAGGREGATES_SUM_DESCRIPTION = 3838,
		IDS_NATIVESQLAGGREGATES_STDDEVSAMP_DESCRIPTION = 3839,
		IDS_NATIVESQLAGGREGATES_STDDEVPOP_DESCRIPTION = 3840,
		IDS_NATIVESQLAGGREGATES_VARSAMP_DESCRIPTION = 3841,
		IDS_NATIVESQLAGGREGATES_VARPOP_DESCRIPTION = 3842,
		IDS_NATIVESQLAGGREGATES_TABLENOTFOUND_ERROR = 3843,
		IDS_NATIVESQLAGGREGATES_FUNCTIONNOTSUPPORTED_ERROR = 3844,
		IDS_NATIVESQLAGGREGATES_1TO1NOTSUPPORTED_ERROR = 3845,
		IDS_NATIVESQLAGGREGATES_EXPRESSIONNOTSUPPORTED_ERROR = 3846,
		IDS_NATIVESQLAGGREGATES_SUBTABLESNOTSUPPORTED_ERROR = 3847,
		IDS_NATIVESQLAGGREGATES_NOTABLESPECIFIED_ERROR = 3848,
		IDS_NATIVESQLAGGREGATES_TABLE_UNCLEAR_ERROR = 3849,
		/// <summary>
		/// 33527 lies far outside the consecutive run 3830 to 3850 used by the other members.
		/// </summary>
		IDS_WEBDESIGNER_EXCEPTION_NO_DATA = 33527,
		IDS_NODATA_EXCEPTION = 3850,
	}
#pragma warning restore 1591

	/// <summary>
	/// Internal, with implicit values Above 0, Current 1, Below 2 and NotInHierarchy 3.
	/// </summary>
	enum TableRelationToActiveTable
	{
		Above,
		Current,
		Below,
		NotInHierarchy
	}

	public delegate void VariableHelpTextHandler(object sender, VariableHelpTextEventArgs e);

	public delegate void ViewerButtonClickedHandler(object sender, ViewerButtonClickedEventArgs e);
}
