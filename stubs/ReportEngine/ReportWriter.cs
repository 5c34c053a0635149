// Writes the stand-in engine's printed sections as real files: PDF (a minimal PDF written here), text, HTML, CSV,
// an Excel workbook (ClosedXML), XML, a picture or SVG of the first page; and prints them through System.Drawing.Printing,
// or into a folder when the machine has no printer.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using ClosedXML.Excel;

namespace ReportEngine
{
	/// <summary>
	/// Lays report sections out as text lines per page, then writes them in the format named by the
	/// target passed to Write, or prints them. Pages builds those lines: the title and variables
	/// head a section's first page, cells are padded to column widths capped at 30 characters, and
	/// each run of child-table rows gets its own header and is indented by its level. The PDF is
	/// built by hand from those lines, while HTML, CSV, the ClosedXML workbook and XML read the
	/// sections directly. A PNG or JPEG picture comes from a temporary preview file passed to
	/// PreviewStorage.Convert, whereas the SVG is drawn from the first page's lines. PrintTo sends
	/// the pages to a System.Drawing printer or, when HasPrinter finds none, writes a PDF into
	/// PrinterFolder and returns its path.
	/// </summary>
	public sealed class ReportWriter
	{
		/// <summary>Folder that takes print jobs on a machine without a printer (REPORTENGINE_PRINTER_FOLDER overrides it).</summary>
		public static string PrinterFolder =>
			Environment.GetEnvironmentVariable("REPORTENGINE_PRINTER_FOLDER") ?? Path.Combine(Path.GetTempPath(), "ReportEngine", "Printer");

		public const string PreviewHeader = "# ReportEngine preview";

		/// <summary>Reads a preview file (target PRV) back into its pages' text lines; null when it is none.</summary>
		public static List<List<string>> ReadPreview(string path)
		{
			string text = File.ReadAllText(path, Encoding.UTF8);
			if (!text.StartsWith(PreviewHeader)) return null;
			return text.Substring(PreviewHeader.Length).TrimStart('\n').Split('\f').Select(p => p.TrimStart('\n').Split('\n').ToList()).ToList();
		}

		private readonly string _title;
		private readonly List<ReportSection> _sections;

		public ReportWriter(string title, List<ReportSection> sections) { _title = title; _sections = sections; }
		/// <summary>A writer over pages already laid out (a preview file's): PDF, text and printing only.</summary>
		public ReportWriter(string title, List<List<string>> pages) { _title = title; _pages = pages; }
		private readonly List<List<string>> _pages;

		public bool Write(string target, string path)
		{
			string dir = Path.GetDirectoryName(Path.GetFullPath(path));
			Directory.CreateDirectory(dir);
			switch ((target ?? "PDF").ToUpperInvariant())
			{
				case "PDF": File.WriteAllBytes(path, Pdf()); return true;
				case "TXT": case "TXT_LAYOUT": File.WriteAllText(path, string.Join(Environment.NewLine, Pages().SelectMany(p => p)), Encoding.UTF8); return true;
				case "HTML": case "XHTML": case "MHTML": case "JQM": File.WriteAllText(path, Html(), Encoding.UTF8); return true;
				case "CSV": File.WriteAllText(path, Csv(), Encoding.UTF8); return true;
				case "XLS": Workbook(path); return true;
				case "XML": File.WriteAllText(path, Xml(), Encoding.UTF8); return true;
				case "PRV": File.WriteAllText(path, PreviewHeader + "\n" + string.Join("\f\n", Pages().Select(p => string.Join("\n", p))), Encoding.UTF8); return true;
				case "PICTURE_PNG": case "PICTURE_JPEG": case "SVG": return Picture(target.ToUpperInvariant(), path);
				default: return false;
			}
		}

		/// <summary>The first page as a preview page draws it: a PNG or JPEG picture, or an SVG with its text lines.</summary>
		private bool Picture(string target, string path)
		{
			if (target == "SVG")
			{
				var lines = Pages().FirstOrDefault() ?? new List<string>();
				File.WriteAllText(path, $"<svg xmlns=\"http://www.w3.org/2000/svg\" width=\"{PreviewStorage.PageWidth}\" height=\"{PreviewStorage.PageHeight}\">" +
					"<rect width=\"100%\" height=\"100%\" fill=\"white\"/>" + string.Concat(lines.Select((l, i) =>
					$"<text x=\"60\" y=\"{72 + 14 * i}\" font-family=\"monospace\" font-size=\"12.5\" xml:space=\"preserve\">{WebUtility.HtmlEncode(l)}</text>")) + "</svg>", Encoding.UTF8);
				return true;
			}
			string preview = Path.GetTempFileName();
			Write("PRV", preview);
			var handle = PreviewStorage.Open(preview);
			PreviewStorage.DeleteOnClose(handle);
			try { return PreviewStorage.Convert(handle, path, target) == ReportJob.Ok; }
			finally { PreviewStorage.Close(handle); }
		}

		/// <summary>Text lines of each page: title and variables on a section's first page, then the column header and rows.</summary>
		public List<List<string>> Pages()
		{
			if (_pages != null) return _pages;
			var pages = new List<List<string>>();
			foreach (var section in _sections)
			{
				int[] widths = Widths(section, null);
				var childWidths = section.ChildColumns.Keys.ToDictionary(t => t, t => Widths(section, t), StringComparer.OrdinalIgnoreCase);
				for (int p = 0; p < section.Pages.Count; p++)
				{
					var lines = new List<string>();
					if (p == 0)
					{
						lines.Add(_title);
						lines.AddRange(section.Variables.Select(v => v.Name + ": " + v.Value));
						lines.Add(string.Empty);
					}
					if (section.Columns.Count > 0)
						lines.Add(Row(section.Columns.Select(Short).ToArray(), widths));
					ChildRow previous = null;
					foreach (var r in section.Pages[p])
					{
						if (!section.ChildRows.TryGetValue(r, out ChildRow child))
						{
							if (section.Columns.Count > 0) lines.Add(Row(r, widths));
						}
						else
						{
							string indent = new string(' ', 4 * child.Level);
							if (previous?.Table != child.Table)
								lines.Add(indent + Row(section.ChildColumns[child.Table].Select(Short).ToArray(), childWidths[child.Table]));
							lines.Add(indent + Row(r, childWidths[child.Table]));
						}
						previous = child;
					}
					pages.Add(lines);
				}
			}
			if (pages.Count == 0) pages.Add(new List<string> { _title });
			return pages;
		}

		private static string Short(string column) => column.Substring(column.LastIndexOf('.') + 1);

		/// <summary>The column widths of a section's root rows, or of the rows of one of its child tables.</summary>
		private static int[] Widths(ReportSection section, string childTable)
		{
			var columns = childTable == null ? section.Columns : section.ChildColumns[childTable];
			var rows = section.Pages.SelectMany(p => p).Where(r => (section.ChildRows.TryGetValue(r, out ChildRow c) ? c.Table : null) == childTable).ToList();
			return columns.Select((c, i) => Math.Min(30, Math.Max(Short(c).Length, rows.Select(r => r[i].Length).DefaultIfEmpty(0).Max()))).ToArray();
		}

		/// <summary>A row's columns: the section's, or its child table's (null for the section's).</summary>
		private static List<string> ColumnsOf(ReportSection section, string[] row, out ChildRow child) =>
			section.ChildRows.TryGetValue(row, out child) ? section.ChildColumns[child.Table] : section.Columns;

		private static string Row(string[] cells, int[] widths) =>
			string.Join("  ", cells.Select((c, i) => (c.Length > widths[i] ? c.Substring(0, widths[i]) : c).PadRight(widths[i]))).TrimEnd();

		private string Html()
		{
			var sb = new StringBuilder("<!DOCTYPE html>\n<html><head><meta charset=\"utf-8\"><title>").Append(WebUtility.HtmlEncode(_title)).Append("</title></head><body>\n");
			foreach (var s in _sections)
			{
				sb.Append("<h1>").Append(WebUtility.HtmlEncode(_title)).Append("</h1>\n<dl>\n");
				foreach (var v in s.Variables) sb.Append("<dt>").Append(WebUtility.HtmlEncode(v.Name)).Append("</dt><dd>").Append(WebUtility.HtmlEncode(v.Value)).Append("</dd>\n");
				sb.Append("</dl>\n<table border=\"1\">\n<tr>");
				foreach (var c in s.Columns) sb.Append("<th>").Append(WebUtility.HtmlEncode(Short(c))).Append("</th>");
				sb.Append("</tr>\n");
				List<string> previous = s.Columns;
				foreach (var r in s.Pages.SelectMany(p => p))
				{
					var columns = ColumnsOf(s, r, out ChildRow child);
					string indent = string.Concat(Enumerable.Repeat("<td></td>", child?.Level ?? 0));
					if (child != null && columns != previous)
						sb.Append("<tr>").Append(indent).Append(string.Concat(columns.Select(c => "<th>" + WebUtility.HtmlEncode(Short(c)) + "</th>"))).Append("</tr>\n");
					sb.Append("<tr>").Append(indent).Append(string.Concat(r.Select(c => "<td>" + WebUtility.HtmlEncode(c) + "</td>"))).Append("</tr>\n");
					previous = columns;
				}
				sb.Append("</table>\n");
			}
			return sb.Append("</body></html>\n").ToString();
		}

		private static string CsvCell(string s) => s.IndexOfAny(new[] { ';', '"', '\n', '\r' }) >= 0 ? "\"" + s.Replace("\"", "\"\"") + "\"" : s;

		private string Csv()
		{
			var sb = new StringBuilder();
			foreach (var s in _sections)
			{
				sb.AppendLine(string.Join(";", s.Columns.Select(CsvCell)));
				foreach (var r in Rows(s, c => c)) sb.AppendLine(string.Join(";", r.Select(CsvCell)));
			}
			return sb.ToString();
		}

		/// <summary>A section's rows as table cells: child rows indented by empty cells, their table's column header (named by header) before them.</summary>
		private static IEnumerable<string[]> Rows(ReportSection s, Func<string, string> header)
		{
			List<string> previous = s.Columns;
			foreach (var r in s.Pages.SelectMany(p => p))
			{
				var columns = ColumnsOf(s, r, out ChildRow child);
				var indent = Enumerable.Repeat(string.Empty, child?.Level ?? 0);
				if (child != null && columns != previous) yield return indent.Concat(columns.Select(header)).ToArray();
				yield return indent.Concat(r).ToArray();
				previous = columns;
			}
		}

		/// <summary>An xlsx workbook whatever the file's extension: one sheet, each section's column header and rows below the last.</summary>
		private void Workbook(string path)
		{
			using (var workbook = new XLWorkbook())
			using (var file = File.Create(path))
			{
				var sheet = workbook.AddWorksheet();
				int row = 1;
				foreach (var s in _sections)
					foreach (var cells in new[] { s.Columns.Select(Short).ToArray() }.Concat(Rows(s, Short)))
					{
						for (int c = 0; c < cells.Length; c++) sheet.Cell(row, c + 1).Value = cells[c];
						row++;
					}
				workbook.SaveAs(file);
			}
		}

		private string Xml()
		{
			var sb = new StringBuilder("<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<report title=\"").Append(WebUtility.HtmlEncode(_title)).Append("\">\n");
			foreach (var s in _sections)
			{
				sb.Append("<section>\n");
				foreach (var v in s.Variables) sb.Append("<variable name=\"").Append(WebUtility.HtmlEncode(v.Name)).Append("\">").Append(WebUtility.HtmlEncode(v.Value)).Append("</variable>\n");
				foreach (var r in s.Pages.SelectMany(p => p))
				{
					var columns = ColumnsOf(s, r, out ChildRow child);
					sb.Append(child == null ? "<row>" : "<row level=\"" + child.Level + "\">").Append(string.Concat(r.Select((c, i) => "<field name=\"" + WebUtility.HtmlEncode(columns[i]) + "\">" + WebUtility.HtmlEncode(c) + "</field>"))).Append("</row>\n");
				}
				sb.Append("</section>\n");
			}
			return sb.Append("</report>\n").ToString();
		}

		/// <summary>A PDF 1.4 file: A4 pages, Helvetica 9pt (Courier for the tables), Latin-1 text.</summary>
		public byte[] Pdf()
		{
			var pages = Pages();
			var objects = new List<string>();
			int pageCount = pages.Count;
			// 1 catalog, 2 pages, 3 font, 4 font, then page + content pairs
			objects.Add("<< /Type /Catalog /Pages 2 0 R >>");
			objects.Add("<< /Type /Pages /Kids [" + string.Join(" ", Enumerable.Range(0, pageCount).Select(i => (5 + 2 * i) + " 0 R")) + "] /Count " + pageCount + " >>");
			objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica-Bold /Encoding /WinAnsiEncoding >>");
			objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>");
			foreach (var lines in pages)
			{
				var content = new StringBuilder("BT\n/F2 9 Tf\n11 TL\n40 800 Td\n");
				for (int i = 0; i < lines.Count; i++)
					content.Append(i == 0 ? "/F1 12 Tf " : i == 1 ? "/F2 9 Tf " : string.Empty).Append('(').Append(Escape(lines[i])).Append(") Tj T*\n");
				content.Append("ET");
				int contentObj = objects.Count + 2;
				objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R /F2 4 0 R >> >> /Contents " + contentObj + " 0 R >>");
				string stream = content.ToString();
				objects.Add("<< /Length " + stream.Length + " >>\nstream\n" + stream + "\nendstream");
			}
			var ms = new MemoryStream();
			void Put(string s) { foreach (char c in s) ms.WriteByte((byte)c); }
			Put("%PDF-1.4\n%\xe2\xe3\xcf\xd3\n");
			var offsets = new List<long>();
			for (int i = 0; i < objects.Count; i++)
			{
				offsets.Add(ms.Position);
				Put((i + 1) + " 0 obj\n" + objects[i] + "\nendobj\n");
			}
			long xref = ms.Position;
			Put("xref\n0 " + (objects.Count + 1) + "\n0000000000 65535 f \n");
			foreach (long o in offsets) Put(o.ToString("D10", CultureInfo.InvariantCulture) + " 00000 n \n");
			Put("trailer\n<< /Size " + (objects.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
			return ms.ToArray();
		}

		private static string Escape(string s)
		{
			var sb = new StringBuilder();
			foreach (char c in s)
			{
				if (c == '(' || c == ')' || c == '\\') sb.Append('\\').Append(c);
				else if (c < 32) sb.Append(' ');
				else if (c > 255) sb.Append('?');
				else sb.Append(c);
			}
			return sb.ToString();
		}

		private static bool HasPrinter(string name)
		{
			try
			{
				var installed = PrinterSettings.InstalledPrinters.Cast<string>().ToList();
				return string.IsNullOrEmpty(name) ? installed.Count > 0 : installed.Contains(name);
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>Prints the pages on the named (or default) printer; with no such printer, writes a PDF into PrinterFolder. Returns where it went.</summary>
		public string PrintTo(string printerName)
		{
			if (!HasPrinter(printerName))
			{
				Directory.CreateDirectory(PrinterFolder);
				string safe = string.Concat((string.IsNullOrEmpty(printerName) ? "printer" : printerName).Select(c => Path.GetInvalidFileNameChars().Contains(c) ? '_' : c));
				string file = Path.Combine(PrinterFolder, safe + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss_fff", CultureInfo.InvariantCulture) + ".pdf");
				File.WriteAllBytes(file, Pdf());
				return file;
			}
			var pages = Pages();
			int index = 0;
			using (var doc = new PrintDocument())
			using (var font = new Font(FontFamily.GenericMonospace, 9))
			{
				if (!string.IsNullOrEmpty(printerName)) doc.PrinterSettings.PrinterName = printerName;
				doc.DocumentName = _title;
				doc.PrintPage += (s, e) =>
				{
					float y = e.MarginBounds.Top;
					foreach (var line in pages[index])
					{
						e.Graphics.DrawString(line, font, Brushes.Black, e.MarginBounds.Left, y);
						y += font.GetHeight(e.Graphics);
					}
					e.HasMorePages = ++index < pages.Count;
				};
				doc.Print();
				return doc.PrinterSettings.PrinterName;
			}
		}
	}
}
