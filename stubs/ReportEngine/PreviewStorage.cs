// Stand-in for the native preview storage functions (open, draw, convert, print, close) that PreviewFile calls:
// works on the preview files this engine writes (ReportWriter target "PRV"), each page's text lines on an A4 page.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;

namespace ReportEngine
{
	public static class PreviewStorage
	{
		/// <summary>A4 in hundredths of an inch, the unit Draw works in.</summary>
		public const int PageWidth = 827, PageHeight = 1169;

		private sealed class Storage { public string File; public List<List<string>> Pages; public bool DeleteOnClose; }
		private static readonly Dictionary<IntPtr, Storage> Storages = new Dictionary<IntPtr, Storage>();
		private static int _next;

		private static readonly Dictionary<string, ImageFormat> Pictures = new Dictionary<string, ImageFormat>(StringComparer.OrdinalIgnoreCase)
			{ ["PICTURE_PNG"] = ImageFormat.Png, ["PICTURE_JPEG"] = ImageFormat.Jpeg, ["PICTURE_TIFF"] = ImageFormat.Tiff };

		/// <summary>Opens a preview file; IntPtr.Zero when it is missing or no preview file.</summary>
		public static IntPtr Open(string file)
		{
			var pages = File.Exists(file) ? ReportWriter.ReadPreview(file) : null;
			if (pages == null) return IntPtr.Zero;
			lock (Storages)
			{
				var handle = new IntPtr(++_next);
				Storages[handle] = new Storage { File = file, Pages = pages };
				return handle;
			}
		}

		private static Storage Get(IntPtr handle) { lock (Storages) return Storages[handle]; }

		public static void DeleteOnClose(IntPtr handle) => Get(handle).DeleteOnClose = true;

		public static void Close(IntPtr handle)
		{
			Storage storage;
			lock (Storages)
			{
				if (!Storages.TryGetValue(handle, out storage)) return;
				Storages.Remove(handle);
			}
			if (storage.DeleteOnClose) File.Delete(storage.File);
		}

		public static int PageCount(IntPtr handle) => Get(handle).Pages.Count;

		/// <summary>Draws the page (index from 0) in hundredths of an inch.</summary>
		public static void Draw(IntPtr handle, int index, Graphics graphics)
		{
			using (var font = new Font(FontFamily.GenericMonospace, 12.5f, GraphicsUnit.World))
			{
				float y = 60;
				foreach (string line in Get(handle).Pages[index])
				{
					graphics.DrawString(line, font, Brushes.Black, 60, y);
					y += 14;
				}
			}
		}

		/// <summary>The page (index from 0) on white, height pixels high.</summary>
		public static Bitmap Render(IntPtr handle, int index, int height)
		{
			var bitmap = new Bitmap(height * PageWidth / PageHeight, height);
			using (var graphics = Graphics.FromImage(bitmap))
			{
				graphics.Clear(Color.White);
				graphics.ScaleTransform(height / (float)PageHeight, height / (float)PageHeight);
				Draw(handle, index, graphics);
			}
			return bitmap;
		}

		/// <summary>
		/// Converts to "FORMAT[;Export.PageIndexRange=first-last]" (pages from 1): a picture (PICTURE_PNG, _JPEG, _TIFF) of the
		/// range's first page at 150 dpi, or PDF / TXT of the range (no PICTURE_MULTITIFF: Mono's GDI+ writes no multi-page TIFF). 0, or an engine error code.
		/// </summary>
		public static int Convert(IntPtr handle, string destination, string format)
		{
			var storage = Get(handle);
			string[] parts = format.Split(';');
			int first = 1, last = storage.Pages.Count;
			foreach (string option in parts.Skip(1).Where(o => o.StartsWith("Export.PageIndexRange=", StringComparison.OrdinalIgnoreCase)))
			{
				string[] range = option.Substring(option.IndexOf('=') + 1).Split('-');
				first = int.Parse(range[0]);
				last = int.Parse(range[1]);
			}
			if (first < 1 || last > storage.Pages.Count || first > last) return ReportJob.ErrParameter;
			if (Pictures.TryGetValue(parts[0], out var picture))
			{
				using (var bitmap = Render(handle, first - 1, PageHeight * 3 / 2))
					bitmap.Save(destination, picture);
				return ReportJob.Ok;
			}
			if (!new[] { "PDF", "TXT" }.Contains(parts[0].ToUpperInvariant())) return ReportJob.ErrExporting;
			return Writer(storage, first, last, 1).Write(parts[0], destination) ? ReportJob.Ok : ReportJob.ErrExporting;
		}

		/// <summary>Prints pages first..last (from 1) copies times on the printer (or the default one; see ReportWriter.PrintTo).</summary>
		public static int Print(IntPtr handle, string printerName, int first, int last, int copies)
		{
			var storage = Get(handle);
			last = Math.Min(last, storage.Pages.Count);
			if (first < 1 || first > last) return ReportJob.ErrParameter;
			Writer(storage, first, last, Math.Max(1, copies)).PrintTo(printerName);
			return ReportJob.Ok;
		}

		private static ReportWriter Writer(Storage storage, int first, int last, int copies) =>
			new ReportWriter(Path.GetFileNameWithoutExtension(storage.File),
				Enumerable.Repeat(storage.Pages.GetRange(first - 1, last - first + 1), copies).SelectMany(p => p).ToList());
	}
}
