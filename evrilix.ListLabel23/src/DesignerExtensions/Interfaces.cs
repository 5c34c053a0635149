// COM-style interfaces between the designer extensions and the engine, with the members the wrapper implements and calls.
using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel23.DesignerExtensions
{
	/// <summary>
	/// The interface is IUnknown-based, so the native side calls its members by vtable slot. The
	/// slots follow the declaration order here, so members must not be reordered, inserted or
	/// removed unless the native layout changes the same way. The Guid is the identity the
	/// interface is queried by.
	/// </summary>
	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3cbae4e8-8880-11d2-96a3-0060086fefd5")]
	public interface IDesignerObject
	{
		/// <summary>
		/// PreserveSig hands back the raw int status (an HRESULT) instead of having interop throw
		/// on failure, so callers must check it themselves; results come back through the out and
		/// ref parameters.
		/// </summary>
		[PreserveSig] int SetLLJob(int hLLJob, int pLLBase);
		[PreserveSig] int GetName(out string pbsName);
		[PreserveSig] int GetDescr(out string pbsDescr);
		[PreserveSig] int GetIcon(out IntPtr phIcon);
		[PreserveSig] int IsProjectSupported(int nProjType, out bool pbSupported);
		[PreserveSig] int SetOption(int nOption, int nValue);
		[PreserveSig] int GetOption(int nOption, out IntPtr pnValue);
		[PreserveSig] int SetOptionString(string sOption, string sText);
		[PreserveSig] int GetOptionString(string sOption, out string psText);
		[PreserveSig] int SetParameters(object pUnk);
		[PreserveSig] int GetParameters(object pUnk);
		/// <summary>
		/// MarshalAs IUnknown returns the new object as a bare IUnknown, so a caller must cast or
		/// query it for IDesignerObject before use.
		/// </summary>
		[PreserveSig] int Clone([MarshalAs(UnmanagedType.IUnknown)] out object ppNewObj);
		[PreserveSig] int FirstCreation(IntPtr hWndParent);
		[PreserveSig] int GetMinDimensionsSCM(bool bForNew, ref int ptMinSize);
		/// <summary>
		/// The paint rectangle is passed by reference, so both sides work on the same RECT rather
		/// than on a copy.
		/// </summary>
		[PreserveSig] int Show(IntPtr hDC, ref RECT prcPaint, IntPtr hExportProfJob, IntPtr hExportProfList, int nExportVerbosity, int nDestination, bool bSelected);
		[PreserveSig] int GetTrueRect(ref RECT prc);
		[PreserveSig] int GetErrorcode();
		[PreserveSig] int AllowPageBreak();
		[PreserveSig] int ResetPrintState();
		[PreserveSig] int ForceResetPrintState();
		[PreserveSig] int PrintWaiting();
		[PreserveSig] int PrintUnfinished();
		[PreserveSig] int PrintFinished();
		[PreserveSig] int PrintPastFinished();
		[PreserveSig] int SetNtfySink(object pNtfySink);
		[PreserveSig] int Edit(IntPtr hWnd, PointInt ptMouse);
		[PreserveSig] int ClearEditPartInfo();
		[PreserveSig] int CanEditPart(PointInt ptMouse, IntPtr phMenu);
		[PreserveSig] int EditPart(IntPtr hWnd, PointInt ptMouse, int nMenuID);
		[PreserveSig] int CancelEditPart();
		[PreserveSig] int OnDragDrop(IntPtr pDataObj, int grfKeyState, PointInt p, IntPtr pdwEffect, bool bQuery);
		[PreserveSig] int IsSetFontSupported(out bool pbSupported);
		[PreserveSig] int SetFont(IntPtr pLF, int nSize, IntPtr rgbColor);
		[PreserveSig] int OnObject(IntPtr hDC, PointInt ptMouse);
		[PreserveSig] int InObject(IntPtr hDC, PointInt ptMouse);
		[PreserveSig] int CalcDistanceToFrame(IntPtr hDC, PointInt ptMouse, ref int pnDistance);
		[PreserveSig] int OnMouseMove(IntPtr hDC, PointInt ptMouse, ref IntPtr phCrs);
		[PreserveSig] int OnMouseLButton(IntPtr hDC, PointInt ptMouse, IntPtr hWnd);
		[PreserveSig] int OnDeclareChartRow(string sActiveTable);
		[PreserveSig] int CanCreateObjectFromType(int nLLType, string sVarName, [MarshalAs(UnmanagedType.LPStruct)] ref RECT prcCreate);
		[PreserveSig] int GetVarSizeInfo(IntPtr hDC, IntPtr prcSpaceAvailable, ref int pnMinHeight, ref int pnIdealHeight);
	}

	/// <summary>
	/// This follows the COM enumerator pattern: Next asks for up to size items, gives them back as
	/// an IUnknown in functions, and reports in count how many it delivered; Reset starts over.
	/// </summary>
	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3cbae4e9-8880-11d2-96a3-0060086fefd5")]
	public interface IDesignerObjectEnumeration
	{
		[PreserveSig] int Next(int size, [MarshalAs(UnmanagedType.IUnknown)] out object functions, out int count);
		[PreserveSig] int Reset();
	}

	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3cbae4ea-8880-11d2-96a3-0060086fefd5")]
	public interface IPropertyEnumeration
	{
		[PreserveSig] int Next(int size, [MarshalAs(UnmanagedType.IUnknown)] out object property, out int count);
		[PreserveSig] int Skip(int value);
		[PreserveSig] int Reset();
		/// <summary>
		/// Unlike the members above, Clone has no PreserveSig: a failing HRESULT surfaces as a COM
		/// exception, and on success the return value is the cloned enumeration itself.
		/// </summary>
		IPropertyEnumeration Clone();
	}

	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3cbae4eb-8880-11d2-96a3-0060086fefd5")]
	public interface IDesignerObjectNotifySink
	{
		/// <summary>
		/// Notify sink handed to an object through IDesignerObject.SetNtfySink.
		/// </summary>
		[PreserveSig] int UpdateView(int flags, bool immediate);
	}

	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3cbae4ec-8880-11d2-96a3-0060086fefd5")]
	public interface ILlStream
	{
		/// <summary>
		/// Buffers are raw pointers that the caller owns and must size to at least count bytes;
		/// bytesRead and bytesWritten report how many bytes were actually moved, which can be fewer
		/// than count.
		/// </summary>
		[PreserveSig] int Read(IntPtr buffer, int count, out int bytesRead);
		[PreserveSig] int Write(IntPtr buffer, int count, out int bytesWritten);
		/// <summary>
		/// The offset and the resulting position are 64-bit; origin is passed through as a plain
		/// int.
		/// </summary>
		[PreserveSig] int Seek(long offset, int origin, out long newPosition);
	}
}
