// A preview file of the report engine (written in preview mode) opened for drawing and printing its pages.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using ReportEngine;

namespace evrilix.ListLabel23
{
	public class PreviewFile : IDisposable, IEnumerable
	{
		private readonly List<List<string>> _pages;

		public PreviewFile(string fileName, bool willBeDeleted)
		{
			FileName = fileName;
			WillBeDeleted = willBeDeleted;
			_pages = ReportWriter.ReadPreview(fileName) ?? throw new LL_No_PreviewFiles_Exception(fileName);
		}

		public string FileName { get; }
		/// <summary>The file is deleted when this object is disposed.</summary>
		public bool WillBeDeleted { get; }
		public int PageCount => _pages.Count;

		public IEnumerator GetEnumerator() => new PreviewFileEnumerator(_pages);
		public void Dispose()
		{
			if (WillBeDeleted && System.IO.File.Exists(FileName)) System.IO.File.Delete(FileName);
		}
	}

	public class PreviewPage
	{
		private readonly List<string> _lines;
		internal PreviewPage(List<string> lines) { _lines = lines; }

		public PageSettings PageSettings { get; } = new PageSettings { Landscape = false };

		public void Draw(Graphics graphics)
		{
			using (var font = new Font(FontFamily.GenericMonospace, 9))
			{
				float y = 40;
				foreach (string line in _lines)
				{
					graphics.DrawString(line, font, Brushes.Black, 40, y);
					y += font.GetHeight(graphics);
				}
			}
		}
	}

	public class PreviewFileEnumerator : IEnumerator
	{
		private readonly List<List<string>> _pages;
		private int _index = -1;
		internal PreviewFileEnumerator(List<List<string>> pages) { _pages = pages; }
		public PreviewPage Current => new PreviewPage(_pages[_index]);
		object IEnumerator.Current => Current;
		public bool MoveNext() => ++_index < _pages.Count;
		public void Reset() => _index = -1;
	}
}
