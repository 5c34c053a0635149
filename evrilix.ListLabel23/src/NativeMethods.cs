// Native entry points the wrapper calls directly: the engine's control and viewer functions go to the
// stand-in report engine (stubs/ReportEngine), window messages to its RTF editor (RtfEditor) or viewer control (PreviewViewer); events are the operating system's.
using System;
using System.Runtime.InteropServices;
using System.Text;
using ReportEngine;

namespace evrilix.ListLabel23
{
	internal static class NativeMethods
	{
		internal const uint EM_EXGETSEL = 0x0434;
		internal const uint EM_EXSETSEL = 0x0437;

		private static int _ctlJobs;

		internal static void CtlJobOpen32() => _ctlJobs++;
		internal static void CtlJobOpen64() => _ctlJobs++;
		internal static void CtlJobClose32() => _ctlJobs--;
		internal static void CtlJobClose64() => _ctlJobs--;

		/// <summary>The stand-in engine has no button bitmaps: nothing to paint, none counted.</summary>
		internal static void CtlPaintPushButtonBMP32(IntPtr hDC, int nBitmap, int nState, IntPtr pRC, bool bCenter) { }
		internal static void CtlPaintPushButtonBMP64(IntPtr hDC, int nBitmap, int nState, IntPtr pRC, bool bCenter) { }
		internal static uint CtlGetInternalBitmapCount32() => 0;
		internal static uint CtlGetInternalBitmapCount64() => 0;

		internal static int CtlMessageBoxEx32(IntPtr handle, string text, string title, int mode, int helpId) => CtlMessageBoxEx64(handle, text, title, mode, helpId);

		internal static int CtlMessageBoxEx64(IntPtr handle, string text, string title, int mode, int helpId) =>
			(int)System.Windows.Forms.MessageBox.Show(text, title, (System.Windows.Forms.MessageBoxButtons)(mode & 0x0F), (System.Windows.Forms.MessageBoxIcon)(mode & 0xF0));

		internal static string LsGetViewerControlClassName32() => "STATIC";
		internal static string LsGetViewerControlClassName64() => "STATIC";

		internal static void LlPrintAbort32(int job) => ReportJob.Get(job)?.Abort();
		internal static void LlPrintAbort64(int job) => ReportJob.Get(job)?.Abort();

		/// <summary>Window messages go to the stand-in's RTF editor (RtfEditor) or viewer control (PreviewViewer); other windows get 0.</summary>
		internal static IntPtr SendMessage(IntPtr hWnd, uint msg, IntPtr wParam, IntPtr lParam) =>
			(IntPtr)(RtfEditor.IsEditorWindow(hWnd) ? RtfEditor.Send(hWnd, msg, wParam, lParam) : PreviewViewer.Send(hWnd, msg, wParam, lParam));
		internal static IntPtr SendMessage(IntPtr hWnd, uint msg, IntPtr wParam, string lParam) => (IntPtr)PreviewViewer.Send(hWnd, msg, wParam, lParam);
		internal static IntPtr SendMessage(IntPtr hWnd, uint msg, string wParam, string lParam) => (IntPtr)PreviewViewer.Send(hWnd, msg, IntPtr.Zero, lParam);
		internal static IntPtr SendMessage(IntPtr hWnd, uint msg, IntPtr wParam, StringBuilder lParam) => (IntPtr)PreviewViewer.Send(hWnd, msg, wParam, lParam);
		internal static IntPtr SendMessage(IntPtr hWnd, uint msg, string wParam, StringBuilder lParam) => (IntPtr)PreviewViewer.Send(hWnd, msg, IntPtr.Zero, lParam);
		internal static IntPtr SendMessage(IntPtr hWnd, uint msg, IntPtr wParam, LlStgsysCallbackHandler lParam) => (IntPtr)PreviewViewer.Send(hWnd, msg, wParam, lParam);
		internal static bool PostMessage(IntPtr hWnd, uint msg, IntPtr wParam, IntPtr lParam) => PreviewViewer.Send(hWnd, msg, wParam, lParam) >= 0;
		[DllImport("kernel32.dll")]
		internal static extern bool SetEvent(IntPtr hEvent);
		/// <summary>The engine's modules are the managed stand-in: no library to load, no entry point to find.</summary>
		internal static IntPtr LoadLibrary(string fileName) => IntPtr.Zero;
		internal static IntPtr GetProcAddress(IntPtr module, string procName) => IntPtr.Zero;
	}
}
