// Stand-in for the native preview viewer control: answers the window messages the wrapper's preview control
// sends (load file, page count, current page, file name, zoom) and paints the current page of a preview file
// of this engine (PreviewStorage) into the control's window.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace ReportEngine
{
	public static class PreviewViewer
	{
		private const int GetCurPage = 1032, GetFileName = 1033, GetPageCount = 1036, GetZoom = 1038, LoadFile = 1039, SetCurPage = 1047, SetZoom = 1052;

		private sealed class View { public IntPtr Storage; public string File = string.Empty; public int Page; public int Zoom = 100; public bool Painted; }
		private static readonly Dictionary<IntPtr, View> Views = new Dictionary<IntPtr, View>();

		/// <summary>Handles a message sent to a viewer window; 0 for messages the stand-in has nothing to do for.</summary>
		public static int Send(IntPtr window, uint message, IntPtr wParam, object lParam)
		{
			View view;
			lock (Views)
				if (!Views.TryGetValue(window, out view)) Views[window] = view = new View();
			switch (message)
			{
				case LoadFile:
					if (view.Storage != IntPtr.Zero) PreviewStorage.Close(view.Storage);
					view.File = lParam as string ?? string.Empty;
					view.Storage = PreviewStorage.Open(view.File);
					view.Page = 0;
					if (view.Storage != IntPtr.Zero && ((int)wParam & 4) != 0) PreviewStorage.DeleteOnClose(view.Storage);
					var control = Control.FromHandle(window);
					if (control != null && !view.Painted)
					{
						view.Painted = true;
						control.Paint += (s, e) => Paint(view, e.Graphics, control.ClientSize);
					}
					control?.Invalidate();
					return view.Storage == IntPtr.Zero ? 0 : 1;
				case GetPageCount: return view.Storage == IntPtr.Zero ? 0 : PreviewStorage.PageCount(view.Storage);
				case GetCurPage: return view.Page;
				case SetCurPage:
					view.Page = Math.Max(0, Math.Min((int)wParam, Send(window, GetPageCount, IntPtr.Zero, null) - 1));
					Control.FromHandle(window)?.Invalidate();
					return 0;
				case GetFileName:
					(lParam as StringBuilder)?.Append(view.File);
					return view.File.Length;
				case GetZoom: return view.Zoom;
				case SetZoom: view.Zoom = (int)wParam; return 0;
				default: return 0;
			}
		}

		private static void Paint(View view, Graphics graphics, Size area)
		{
			if (view.Storage == IntPtr.Zero) return;
			float scale = Math.Min(area.Width / (float)PreviewStorage.PageWidth, area.Height / (float)PreviewStorage.PageHeight) * view.Zoom / 100f;
			graphics.FillRectangle(Brushes.White, 0, 0, PreviewStorage.PageWidth * scale, PreviewStorage.PageHeight * scale);
			graphics.ScaleTransform(scale, scale);
			PreviewStorage.Draw(view.Storage, view.Page, graphics);
		}
	}
}
