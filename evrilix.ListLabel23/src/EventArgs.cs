// Event arguments of the ListLabel events.
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23
{
	/// <summary>Base of the arguments that wrap a callback structure of the engine.</summary>
	public abstract class CallbackEventArgs<T> : EventArgs, IDisposable where T : struct
	{
		/// <summary>
		/// Because T is a struct, this field holds the arguments' own copy of the engine's callback
		/// data, and every public property of the derived classes reads from this copy.
		/// </summary>
		internal T CallbackData;
		internal CallbackEventArgs(T data) { CallbackData = data; }
		/// <summary>
		/// The base Dispose does nothing. The drawing subclasses override it to release the
		/// Graphics they may have created.
		/// </summary>
		public virtual void Dispose() { }
	}

	/// <summary>Base of the drawing callbacks: a Graphics on the engine's device context.</summary>
	public abstract class DrawCallbackEventArgs<T> : CallbackEventArgs<T> where T : struct
	{
		/// <summary>
		/// This stays null until Graphics is first read, so a handler that never draws never
		/// creates a Graphics object.
		/// </summary>
		private Graphics _graphics;
		private readonly IntPtr _hdc;
		/// <summary>
		/// NeedsScaling is only stored here and is internal, so handlers cannot see it.
		/// </summary>
		internal DrawCallbackEventArgs(T data, IntPtr hdc, bool needsScaling) : base(data) { _hdc = hdc; NeedsScaling = needsScaling; }
		internal bool NeedsScaling { get; }
		/// <summary>
		/// The first read creates the Graphics from the device context. When the handle is
		/// IntPtr.Zero it draws on a 1x1 bitmap instead, so a handler always gets a usable object.
		/// Later reads return the same instance until Dispose clears it, after which the next read
		/// creates a new one.
		/// </summary>
		public Graphics Graphics => _graphics ??= _hdc != IntPtr.Zero ? Graphics.FromHdc(_hdc) : Graphics.FromImage(new Bitmap(1, 1));
		/// <summary>
		/// Disposing twice is harmless: the null-conditional call skips the second release, and the
		/// field is reset to null.
		/// </summary>
		public override void Dispose() { _graphics?.Dispose(); _graphics = null; }
	}

	public class DrawUserObjectEventArgs : DrawCallbackEventArgs<LlDrawUserObj>
	{
		/// <summary>
		/// This is the one drawing argument type here that passes a real device context (_hPaintDC
		/// from the callback data). The table, object, page and project variants below pass
		/// IntPtr.Zero, so their Graphics is always backed by the 1x1 bitmap.
		/// </summary>
		internal DrawUserObjectEventArgs(LlDrawUserObj data, bool needsScaling) : base(data, data._hPaintDC, needsScaling) { }
		/// <summary>
		/// Name reads the name field of the copied struct. It is computed on each access, not
		/// cached.
		/// </summary>
		public string Name => CallbackData._pszName;
	}

	public class EditUserObjectEventArgs : CallbackEventArgs<LlEditUserObj>
	{
		internal EditUserObjectEventArgs(LlEditUserObj data) : base(data) { }
		public string Name => CallbackData._pszName;
	}

	public class DrawTableLineEventArgs : DrawCallbackEventArgs<LlTableLine>
	{
		/// <summary>
		/// IntPtr.Zero is passed, so Graphics here draws on a 1x1 bitmap, not on the table line's
		/// device.
		/// </summary>
		internal DrawTableLineEventArgs(LlTableLine data, bool needsScaling) : base(data, IntPtr.Zero, needsScaling) { }
	}

	public class DrawTableFieldEventArgs : DrawCallbackEventArgs<LlTableField>
	{
		internal DrawTableFieldEventArgs(LlTableField data, bool needsScaling) : base(data, IntPtr.Zero, needsScaling) { }
	}

	public class EvaluateEventArgs : CallbackEventArgs<LlExtFct>
	{
		internal EvaluateEventArgs(LlExtFct data) : base(data) { }
	}

	public class DrawObjectEventArgs : DrawCallbackEventArgs<LlObject>
	{
		internal DrawObjectEventArgs(LlObject data, bool needsScaling) : base(data, IntPtr.Zero, needsScaling) { }
		/// <summary>
		/// HideObject starts as false. Only a handler that sets it changes the value that is read
		/// back afterwards.
		/// </summary>
		public bool HideObject { get; set; }
	}

	public class DrawPageEventArgs : DrawCallbackEventArgs<LlPage>
	{
		internal DrawPageEventArgs(LlPage data, bool needsScaling) : base(data, IntPtr.Zero, needsScaling) { }
	}

	public class DrawProjectEventArgs : DrawCallbackEventArgs<LlProjectStruct>
	{
		internal DrawProjectEventArgs(LlProjectStruct data, bool needsScaling) : base(data, IntPtr.Zero, needsScaling) { }
	}

	public class ShowHelpEventArgs : EventArgs
	{
		/// <summary>
		/// All values are fixed at construction except IsProcessed. That starts as false and is the
		/// one value a handler can report back.
		/// </summary>
		internal ShowHelpEventArgs(LlHelpType helpType, int topic, DesignerWindow window) { HelpType = helpType; Topic = topic; DesignerWindow = window; }
		public LlHelpType HelpType { get; }
		public int Topic { get; }
		public DesignerWindow DesignerWindow { get; }
		/// <summary>
		/// IsProcessed is false by default. A handler sets it to signal that it dealt with the help
		/// request itself.
		/// </summary>
		public bool IsProcessed { get; set; }
	}

	public class EnableMenuEventArgs : EventArgs
	{
		internal EnableMenuEventArgs(IntPtr menu, DesignerWindow window) { MenuHandle = menu; DesignerWindow = window; }
		public IntPtr MenuHandle { get; }
		public DesignerWindow DesignerWindow { get; }
	}

	public class ModifyMenuEventArgs : EventArgs
	{
		internal ModifyMenuEventArgs(IntPtr menu, DesignerWindow window) { MenuHandle = menu; DesignerWindow = window; }
		public IntPtr MenuHandle { get; }
		public DesignerWindow DesignerWindow { get; }
	}

	public class SelectMenuEventArgs : EventArgs
	{
		internal SelectMenuEventArgs(int menuId, DesignerWindow window) { MenuId = menuId; DesignerWindow = window; }
		public int MenuId { get; }
		public DesignerWindow DesignerWindow { get; }
		/// <summary>
		/// IsProcessed starts as false, so a menu selection counts as unhandled unless a handler
		/// sets it.
		/// </summary>
		public bool IsProcessed { get; set; }
	}

	public class ViewerButtonStateEventArgs : EventArgs
	{
		internal ViewerButtonStateEventArgs(int buttonId, LlViewerButtonState state, ViewerWindow window) { ButtonId = buttonId; State = state; ViewerWindow = window; }
		public int ButtonId { get; }
		/// <summary>
		/// State starts with the value passed in and is settable, so a handler can change the
		/// button state that is read back. ButtonId and ViewerWindow stay fixed.
		/// </summary>
		public LlViewerButtonState State { get; set; }
		public ViewerWindow ViewerWindow { get; }
	}

	public class ViewerButtonClickedEventArgs : EventArgs
	{
		internal ViewerButtonClickedEventArgs(int buttonId, ViewerWindow window) { ButtonId = buttonId; ViewerWindow = window; }
		public int ButtonId { get; }
		public ViewerWindow ViewerWindow { get; }
		/// <summary>
		/// As with the menu selection, IsProcessed starts as false and only a handler sets it to
		/// true.
		/// </summary>
		public bool IsProcessed { get; set; }
	}

	public class ExpressionErrorEventArgs : CallbackEventArgs<NtfyExprErrorEx>
	{
		internal ExpressionErrorEventArgs(NtfyExprErrorEx data) : base(data) { }
		/// <summary>
		/// ErrorText comes from the error string field of the copied notification struct.
		/// </summary>
		public string ErrorText => CallbackData._pszError;
	}

	public class VariableHelpTextEventArgs : EventArgs
	{
		internal VariableHelpTextEventArgs(string variable) { Variable = variable; }
		public string Variable { get; }
		/// <summary>
		/// HelpText is null until a handler assigns a text for the named variable.
		/// </summary>
		public string HelpText { get; set; }
	}

	public class InfoMeterEventArgs : CallbackEventArgs<LlMeterInfo>
	{
		internal InfoMeterEventArgs(LlMeterInfo data) : base(data) { }
	}

	public class HostPrinterEventArgs : CallbackEventArgs<LlPrinter>
	{
		internal HostPrinterEventArgs(LlPrinter data) : base(data) { }
		/// <summary>
		/// ResultValue starts at 0 and is settable by the handler. The printer data itself is only
		/// reachable internally through CallbackData.
		/// </summary>
		public int ResultValue { get; set; }
	}

	public class ChangeDCPropertiesCreateEventArgs : CallbackEventArgs<LlPrinter>
	{
		internal ChangeDCPropertiesCreateEventArgs(LlPrinter data) : base(data) { }
	}

	public class ChangeDCPropertiesDocEventArgs : CallbackEventArgs<LlPrinter>
	{
		internal ChangeDCPropertiesDocEventArgs(LlPrinter data) : base(data) { }
	}

	public class ChangeDCPropertiesPageEventArgs : CallbackEventArgs<LlPrinter>
	{
		internal ChangeDCPropertiesPageEventArgs(LlPrinter data) : base(data) { }
	}

	public class PrintJobInfoEventArgs : CallbackEventArgs<LlPrintJobInfo>
	{
		internal PrintJobInfoEventArgs(LlPrintJobInfo data) : base(data) { }
	}

	public class SaveFilenameEventArgs : EventArgs
	{
		internal SaveFilenameEventArgs(string fileName, bool fromDesigner) { FileName = fileName; FromDesigner = fromDesigner; }
		public string FileName { get; }
		public bool FromDesigner { get; }
	}

	public class ModifyMetafileEventArgs : EventArgs
	{
		internal ModifyMetafileEventArgs(IntPtr metafile) { Metafile = metafile; }
		public IntPtr Metafile { get; }
	}

	public class NotifyEmfPageEventArgs : CallbackEventArgs<LlNtfyEMFHandle>
	{
		internal NotifyEmfPageEventArgs(LlNtfyEMFHandle data) : base(data) { }
	}

	public class NotifyFrameHandleEventArgs : EventArgs
	{
		internal NotifyFrameHandleEventArgs(IntPtr handle) { FrameHandle = handle; }
		public IntPtr FrameHandle { get; }
	}

	public class DelayedValueEventArgs : EventArgs
	{
		/// <summary>
		/// The delayed value struct is kept in an internal field with no public accessor, so
		/// handlers outside the assembly only receive the event itself.
		/// </summary>
		internal LlDelayedValue DelayedValue;
		internal DelayedValueEventArgs(LlDelayedValue data) { DelayedValue = data; }
	}

	public class GetActionStateEventArgs : EventArgs
	{
		internal GetActionStateEventArgs(LlActionState state) { ActionState = state; }
		/// <summary>
		/// ActionState is initialized from the constructor argument and can be replaced by a
		/// handler.
		/// </summary>
		public LlActionState ActionState { get; set; }
	}

	public class DesignerPrintJobEventArgs : CallbackEventArgs<LlDesignerPrintJobInfo>
	{
		internal DesignerPrintJobEventArgs(LlDesignerPrintJobInfo data) : base(data) { }
		/// <summary>
		/// Function casts the raw integer. A value with no matching LlDesignerPrintJob member still
		/// casts without error, and AutoDesignerPrintJobHandler's switch then matches no case and
		/// does nothing.
		/// </summary>
		public LlDesignerPrintJob Function => (LlDesignerPrintJob)CallbackData._nFunction;
		public string ProjectFileName => CallbackData._pszProjectFileName;
		public string OriginalProjectFileName => CallbackData._pszOriginalProjectFileName;
		public IntPtr ControlHandle => CallbackData._hWnd;
		public IntPtr EventHandle => CallbackData._hEvent;
		public int PageCount => CallbackData._nPages;
		public string FixedExportFormat => CallbackData._pszExportFormat;
		public bool SuppressDialog => CallbackData._bSuppressDialog;
		/// <summary>
		/// For the state queries, AutoDesignerPrintJobHandler writes 0 here or the worker's thread
		/// state. The Start, Abort and Finalize branches leave it at its default of 0.
		/// </summary>
		public int ReturnValue { get; set; }
	}

	public class DrilldownJobEventArgs : CallbackEventArgs<LlDrilldownJobInfo>
	{
		internal DrilldownJobEventArgs(LlDrilldownJobInfo data) : base(data) { }
		/// <summary>
		/// The Function cast works like the designer print job one: unknown values fall through the
		/// switch in AutoDrillDownJobHandler without action.
		/// </summary>
		public LlDrilldownJob Function => (LlDrilldownJob)CallbackData._nFunction;
		/// <summary>
		/// JobId carries back the id that the Start branch returned through ReturnValue. A JobId of
		/// 0 is ignored by Finalize and makes PrintJob_Finalize finalize and remove every open
		/// worker.
		/// </summary>
		public int JobId => CallbackData._nJobId;
		public string ProjectFile => CallbackData._pszProjectFileName;
		public string PreviewFileName => CallbackData._pszPreviewFileName;
		/// <summary>
		/// On Start, AutoDrillDownJobHandler stores the newly issued job id here, starting at 1 for
		/// the first job. The other branches leave it at 0.
		/// </summary>
		public int ReturnValue { get; set; }
	}

	public class HyperLinkClickedEventArgs : CallbackEventArgs<LlHyperLinkClicked>
	{
		internal HyperLinkClickedEventArgs(LlHyperLinkClicked data) : base(data) { }
		/// <summary>
		/// ReturnValue starts at 0 and is the only value a handler passes back for a clicked link.
		/// </summary>
		public int ReturnValue { get; set; }
	}

	public class ViewerPrintEventArgs : CallbackEventArgs<ViewerPrintCallbackData>
	{
		internal ViewerPrintEventArgs(ViewerPrintCallbackData data, LlViewerPrintEvent printEvent) : base(data) { PrintEvent = printEvent; }
		public LlViewerPrintEvent PrintEvent { get; }
	}

	public class NotifyProgressEventArgs : EventArgs
	{
		/// <summary>
		/// Text is read from the ref argument once. Later assignments to the property change only
		/// this object.
		/// </summary>
		internal NotifyProgressEventArgs(ref string text, int percentage, NotifyProgressEventType eventType) { Text = text; Percentage = percentage; EventType = eventType; }
		public string Text { get; set; }
		public int Percentage { get; }
		public NotifyProgressEventType EventType { get; }
	}

	public class TriggeredJobInUIThreadEventArgs : EventArgs
	{
		internal TriggeredJobInUIThreadEventArgs(int jobId) { JobId = jobId; }
		public int JobId { get; }
	}

	public class QueryFileNameForExportJobEventArgs : EventArgs
	{
		internal QueryFileNameForExportJobEventArgs(string fileName) { FileName = fileName; }
		public string FileName { get; set; }
	}

	public class ReportStateItemEventArgs : CallbackEventArgs<LlNtfyReportStateItem>
	{
		/// <summary>
		/// The native variant is wrapped once, here in the constructor. Each read of StateObject
		/// returns that same wrapper.
		/// </summary>
		internal ReportStateItemEventArgs(LlNtfyReportStateItem data) : base(data) { StateObject = new NativeVariantWrapper(data.stateObject); }
		public object StateObject { get; }
	}

	public class PageExportFinishedEventArgs : CallbackEventArgs<LlNtfyExporterPageFinished>
	{
		internal PageExportFinishedEventArgs(LlNtfyExporterPageFinished data) : base(data) { }
	}

	public class PageExportedEventArgs : CallbackEventArgs<LlNtfyPageExported>
	{
		internal PageExportedEventArgs(LlNtfyPageExported data) : base(data) { }
	}

	public class ReportParametersCollectedEventArgs : EventArgs
	{
		/// <summary>
		/// Only the owning ListLabel instance is kept, and it is internal. ReturnType starts at its
		/// enum default until a handler sets it.
		/// </summary>
		internal ReportParametersCollectedEventArgs(LlNtfyReportparametersCollected data, ListLabel parent) { Parent = parent; }
		internal ListLabel Parent { get; }
		public NtfyReportParametersCallbackReturnType ReturnType { get; set; }
	}

	public class AutoDefineDataItemEventArgs : EventArgs
	{
		/// <summary>
		/// Unlike most argument types here, this constructor is public. ParentName is fixed, while
		/// Name can be renamed and Suppress starts as false.
		/// </summary>
		public AutoDefineDataItemEventArgs(string parentName, string name) { ParentName = parentName; Name = name; }
		public string ParentName { get; }
		public string Name { get; set; }
		public bool Suppress { get; set; }
	}

	public class AutoDefineElementEventArgs : EventArgs
	{
		/// <summary>
		/// NativeType is read-only. Name, Contents and FieldType can be rewritten by a handler, and
		/// Suppress starts as false.
		/// </summary>
		public AutoDefineElementEventArgs(string name, string contents, LlFieldType fieldType, string nativeType)
		{ Name = name; Contents = contents; FieldType = fieldType; NativeType = nativeType; }
		public string Name { get; set; }
		public string Contents { get; set; }
		public LlFieldType FieldType { get; set; }
		public string NativeType { get; }
		public bool Suppress { get; set; }
	}

	public class AutoDefineNewLineEventArgs : EventArgs
	{
		public AutoDefineNewLineEventArgs(bool isDesignMode) { IsDesignMode = isDesignMode; }
		public bool IsDesignMode { get; }
	}

	public class AutoDefineNewPageEventArgs : EventArgs
	{
		public AutoDefineNewPageEventArgs(bool isDesignMode) { IsDesignMode = isDesignMode; }
		public bool IsDesignMode { get; }
	}

	public class DefineElementsEventArgs : EventArgs
	{
		/// <summary>
		/// UserData and IsDesignMode are fixed. ProgressPercent, IsLastRecord and ResetProjectState
		/// start from the constructor arguments and can be overwritten by a handler.
		/// </summary>
		public DefineElementsEventArgs(object userData, bool isDesignMode, int progressPercent, bool isLastRecord, bool resetProjectState)
		{ UserData = userData; IsDesignMode = isDesignMode; ProgressPercent = progressPercent; IsLastRecord = isLastRecord; ResetProjectState = resetProjectState; }
		public object UserData { get; }
		public bool IsDesignMode { get; }
		public int ProgressPercent { get; set; }
		public bool IsLastRecord { get; set; }
		public bool ResetProjectState { get; set; }
	}
}
