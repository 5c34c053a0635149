// Stand-in for the native preview viewer control: answers the window messages the wrapper's preview control
// sends (load file, page count, current page, file name, zoom) and paints the current page of a preview file
// of this engine (PreviewStorage) into the control's window; and for the engine's preview window (Show).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace ReportEngine
{
	public static class PreviewViewer
	{
		public const int ErrNoPreviewFiles = -17;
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

		/// <summary>Loads a preview file into a viewer window: the file is deleted when the window loads another or closes.</summary>
		public static int Load(IntPtr window, string file, bool deleteOnClose) => Send(window, LoadFile, (IntPtr)(deleteOnClose ? 4 : 0), file);

		/// <summary>Shows a preview file in a window with page buttons until the user closes it; -17 when it is no preview file.</summary>
		public static int Show(string file, IntPtr owner)
		{
			using (var form = new Form { Name = "ReportEnginePreview", Text = Path.GetFileName(file), Width = 640, Height = 860, StartPosition = FormStartPosition.CenterScreen })
			{
				var view = new Panel { Dock = DockStyle.Fill, BackColor = Color.Gray };
				var page = new ToolStripLabel();
				var tools = new ToolStrip();
				void Go(int delta)
				{
					Send(view.Handle, SetCurPage, (IntPtr)(Send(view.Handle, GetCurPage, IntPtr.Zero, null) + delta), null);
					page.Text = (Send(view.Handle, GetCurPage, IntPtr.Zero, null) + 1) + " / " + Send(view.Handle, GetPageCount, IntPtr.Zero, null);
				}
				tools.Items.Add("<", null, (s, e) => Go(-1));
				tools.Items.Add(">", null, (s, e) => Go(1));
				tools.Items.Add(page);
				view.Resize += (s, e) => view.Invalidate();
				form.Controls.Add(view);
				form.Controls.Add(tools);
				try
				{
					if (Load(view.Handle, file, false) == 0) return ErrNoPreviewFiles;
					Go(0);
					form.ShowDialog(Control.FromHandle(owner));
					return 0;
				}
				finally
				{
					Load(view.Handle, string.Empty, false);
					lock (Views) Views.Remove(view.Handle);
				}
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
