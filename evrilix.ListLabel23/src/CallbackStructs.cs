// Callback structures the engine passes to the wrapper's notifications, with the fields the wrapper reads.
using System;
using System.Drawing;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel23
{
	/// <summary>
	/// Sequential layout keeps the fields in declaration order, which has to match the native
	/// structure field by field. With CharSet.Unicode, each string field is marshaled as a pointer
	/// to a UTF-16 string. Every struct in this file except RECT and CHARRANGE starts with the int
	/// _nSize.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LlDrawUserObj { public int _nSize; public string _pszName; public IntPtr _hPaintDC; public IntPtr _hRefDC; }
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LlEditUserObj { public int _nSize; public string _pszName; public IntPtr _hWnd; }
	/// <summary>
	/// No CharSet is given because this struct has no string fields. IntPtr fields are 4 bytes in a
	/// 32-bit process and 8 in a 64-bit one, so the offsets of later fields follow the process
	/// bitness.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct LlTableField { public int _nSize; public IntPtr _hPaintDC; }
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LlExtFct { public int _nSize; public string _pszContents; }
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LlObject { public int _nSize; public string _pszName; public IntPtr _hPaintDC; }
	[StructLayout(LayoutKind.Sequential)]
	public struct LlPrinter { public int _nSize; public IntPtr _hDC; }
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LlPrintJobInfo { public int _nSize; public string _pszDevice; }
	[StructLayout(LayoutKind.Sequential)]
	public struct LlNtfyEMFHandle { public int _nSize; public IntPtr _hEMF; }
	[StructLayout(LayoutKind.Sequential)]
	public struct LlDelayedValue { public int _nSize; public IntPtr _pvValue; }
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LlDesignerPrintJobInfo
	{
		public int _nSize; public int _nFunction; public string _pszProjectFileName; public string _pszOriginalProjectFileName;
		/// <summary>
		/// _bSuppressDialog is marshaled as UnmanagedType.Bool, a 4-byte Win32 BOOL where any
		/// nonzero value reads as true, so it takes four bytes in the layout rather than one.
		/// </summary>
		public IntPtr _hWnd; public IntPtr _hEvent; public int _nPages; public string _pszExportFormat; [MarshalAs(UnmanagedType.Bool)] public bool _bSuppressDialog;
	}
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LlDrilldownJobInfo { public int _nSize; public int _nFunction; public int _nJobId; public string _pszProjectFileName; public string _pszPreviewFileName; }
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LlHyperLinkClicked { public int _nSize; public string _pszLink; }
	[StructLayout(LayoutKind.Sequential)]
	public struct ViewerPrintCallbackData { public int _nSize; public int _nPage; }
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct NtfyExprErrorEx { public int _nSize; public string _pszExpr; public string _pszError; }
	[StructLayout(LayoutKind.Sequential)]
	public struct LlMeterInfo { public int _nSize; public int _nTotal; public int _nCurrent; }
	[StructLayout(LayoutKind.Sequential)]
	public struct LlNtfyReportStateItem { public int _nSize; public IntPtr stateObject; }
	[StructLayout(LayoutKind.Sequential)]
	public struct LlNtfyExporterPageFinished { public int _nSize; public int _nPage; }
	[StructLayout(LayoutKind.Sequential)]
	public struct LlNtfyPageExported { public int _nSize; public int _nPage; }
	[StructLayout(LayoutKind.Sequential)]
	public struct LlNtfyReportparametersCollected { public int _nSize; public IntPtr streamRPContents; }
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	internal struct LlExpressionToHostExpression
	{
		public int _nSize; public string TableName; public int Part; public int ArgumentCount;
		/// <summary>
		/// Name, Result and the four Argument fields stay raw pointers, so nothing in this struct
		/// marshals what they point to; code that reads them must marshal the targets itself.
		/// </summary>
		public IntPtr Name, Result, Argument1, Argument2, Argument3, Argument4;
	}
	[StructLayout(LayoutKind.Sequential)]
	internal struct LlNtfyHostImport { public int _nSize; public IntPtr HwndParent; public int LCID; public IntPtr ItemPath; }
	[StructLayout(LayoutKind.Sequential)]
	internal struct LsNtfyAction { public int _nSize; public int Action; public IntPtr ParameterList; }
	/// <summary>
	/// LoadType and ObjectType are enum fields, so they marshal as the enums' underlying integer
	/// type.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	internal struct LlQueryObjectAllowedData { public int _nSize; public LlProjectLoadType LoadType; public LlQueryObjectAllowedTypes ObjectType; public IntPtr ObjectSubType; }
	[StructLayout(LayoutKind.Sequential)]
	internal struct LlQueryFileNameReplacementData { public int _nSize; public LlProjectLoadType LoadType; public LlItemPathReplaceFileType ItemType; public IntPtr ItemIdentifier; public IntPtr ItemPath; }

	[StructLayout(LayoutKind.Sequential)]
	public struct RECT
	{
		/// <summary>
		/// The four edges are stored as absolute coordinates, not as a position plus a size.
		/// </summary>
		public int left, top, right, bottom;
		/// <summary>
		/// FromLTRB turns edges into position and size, e.g. left 10, top 20, right 110, bottom 70
		/// gives a Rectangle at (10,20) that is 100 wide and 50 high.
		/// </summary>
		public static explicit operator Rectangle(RECT r) => Rectangle.FromLTRB(r.left, r.top, r.right, r.bottom);
		/// <summary>
		/// Rectangle.Right and Bottom are X+Width and Y+Height, so a RECT converted to Rectangle
		/// and back keeps the same four edges.
		/// </summary>
		public static explicit operator RECT(Rectangle r) => new RECT { left = r.Left, top = r.Top, right = r.Right, bottom = r.Bottom };
	}

	/// <summary>
	/// CHARRANGE holds two character positions, cpMin and cpMax, and has no leading size field.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	internal struct CHARRANGE { public int cpMin; public int cpMax; }

	/// <summary>
	/// LlDrilldownJob starts at 1, so a zero value matches none of its names.
	/// </summary>
	public enum LlDrilldownJob { Start = 1, Finalize = 2, PrintJob_Finalize = 3 }
	public enum LlHelpType { Contents = 0, Topic = 1 }
	public enum LlActionState { Disabled = 0, Enabled = 1, Checked = 2 }
	/// <summary>
	/// Each member has an explicit value, so the numbers do not depend on the order of the names.
	/// </summary>
	public enum NtfyReportParametersCallbackReturnType { Default = 0, SupressInvalidRefeshFilterDialog = 1 }
}
