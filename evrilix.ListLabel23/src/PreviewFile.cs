// PreviewFile's (file, willBeDeleted) constructor, file name and pages, drawn by the stand-in engine's preview storage;
// the class's other part is evrilix.ListLabel23.Wpf/src/PreviewFile.cs.
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using ReportEngine;

namespace evrilix.ListLabel23
{
	public partial class PreviewFile
	{
		/// <summary>Opens the file; its pages are read at once, so the file may be deleted (willBeDeleted) while it is open.</summary>
		public PreviewFile(string fileName, bool willBeDeleted) : this(fileName)
		{
			Filename = fileName;
		}

		public string Filename { get; }
		public int Count => PreviewStorage.PageCount(fileHandle);
		public PreviewPage this[int index] => new PreviewPage(fileHandle, index);
		public IEnumerator GetEnumerator() => new PreviewFileEnumerator(this);
	}

	public class PreviewPage
	{
		private readonly IntPtr _handle;
		private readonly int _index;
		internal PreviewPage(IntPtr handle, int index) { _handle = handle; _index = index; }

		public PageSettings PageSettings => new PageSettings();
		public void Draw(Graphics graphics) => PreviewStorage.Draw(_handle, _index, graphics);
		/// <summary>The page as a bitmap size pixels high.</summary>
		public Bitmap GetBitmap(int size) => PreviewStorage.Render(_handle, _index, size);
	}

	public class PreviewFileEnumerator : IEnumerator
	{
		private readonly PreviewFile _file;
		private int _index = -1;
		internal PreviewFileEnumerator(PreviewFile file) { _file = file; }
		public PreviewPage Current => _file[_index];
		object IEnumerator.Current => Current;
		public bool MoveNext() => ++_index < _file.Count;
		public void Reset() => _index = -1;
	}
}
