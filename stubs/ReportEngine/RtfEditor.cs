// Stand-in for the engine's RTF editor object: keeps its text and, once asked to edit, a plain rich-text box
// filling the caller's window; answers the selection messages (EM_EXGETSEL, EM_EXSETSEL) sent to the box's window.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace ReportEngine
{
	public sealed class RtfEditor
	{
		private const uint ExGetSel = 0x0434, ExSetSel = 0x0437;
		private static readonly Dictionary<IntPtr, RichTextBox> Boxes = new Dictionary<IntPtr, RichTextBox>();

		private string _text = string.Empty;
		private RichTextBox _box;

		/// <summary>Called when the user changes the text, or the selection (start, end).</summary>
		public Action ContentsChanged;
		public Action<int, int> SelectionChanged;

		/// <summary>The editor's window, or IntPtr.Zero before Edit.</summary>
		public IntPtr Window => _box?.Handle ?? IntPtr.Zero;

		/// <summary>Hosts the editor in the window (a control of this process), filling it; false when the window is none.</summary>
		public bool Edit(IntPtr window)
		{
			var parent = Control.FromHandle(window);
			if (parent == null) return false;
			_box = new RichTextBox { Dock = DockStyle.Fill };
			SetText(_text, false);
			_box.TextChanged += (s, e) => ContentsChanged?.Invoke();
			_box.SelectionChanged += (s, e) => SelectionChanged?.Invoke(_box.SelectionStart, _box.SelectionStart + _box.SelectionLength);
			parent.Controls.Add(_box);
			IntPtr handle = _box.Handle;
			lock (Boxes) Boxes[handle] = _box;
			_box.HandleDestroyed += (s, e) => { lock (Boxes) Boxes.Remove(handle); };
			return true;
		}

		/// <summary>The text (or only the selection) as RTF or as plain text; before Edit the text as it was set.</summary>
		public string GetText(bool plain, bool selection)
		{
			if (_box == null) return _text;
			if (selection) return plain ? _box.SelectedText : _box.SelectedRtf;
			return plain ? _box.Text : _box.Rtf;
		}

		/// <summary>Sets the text, or replaces the selection: RTF when it starts with "{\rtf", else plain text.</summary>
		public void SetText(string text, bool selection)
		{
			text = text ?? string.Empty;
			if (_box == null) _text = text;
			else if (text.StartsWith(@"{\rtf", StringComparison.Ordinal))
			{
				if (selection) _box.SelectedRtf = text;
				else _box.Rtf = text;
			}
			else if (selection) _box.SelectedText = text;
			else _box.Text = text;
		}

		public static bool IsEditorWindow(IntPtr window)
		{
			lock (Boxes) return Boxes.ContainsKey(window);
		}

		/// <summary>Answers a message sent to an editor's window: EM_EXGETSEL and EM_EXSETSEL with a CHARRANGE (start, end) at lParam.</summary>
		public static int Send(IntPtr window, uint message, IntPtr wParam, IntPtr lParam)
		{
			RichTextBox box;
			lock (Boxes) box = Boxes[window];
			switch (message)
			{
				case ExGetSel:
					Marshal.WriteInt32(lParam, 0, box.SelectionStart);
					Marshal.WriteInt32(lParam, 4, box.SelectionStart + box.SelectionLength);
					return 0;
				case ExSetSel:
					int start = Marshal.ReadInt32(lParam, 0);
					box.Select(start, Marshal.ReadInt32(lParam, 4) - start);
					return 0;
				default: return 0;
			}
		}
	}
}
