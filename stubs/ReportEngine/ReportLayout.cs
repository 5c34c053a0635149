// The stand-in engine's own plain layout file (title, table, variables, columns), read and written as key=value lines,
// and opened as a DOM project too.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ReportEngine
{
	public sealed class ReportLayout
	{
		public const string Header = "# ReportEngine layout";
		public int ProjectType = 2;
		public string Title;
		public string Table;
		/// <summary>Null means all variables / all fields of the current table.</summary>
		public List<string> Variables;
		public List<string> Columns;
		/// <summary>Text objects of a DOM project: expressions printed (evaluated) as the title.</summary>
		public List<string> Texts;

		public static ReportLayout Load(string path)
		{
			var lines = File.ReadAllLines(path);
			if (lines.Length == 0 || lines[0].Trim() != Header) return FromProject(DomNode.Load(path));
			var layout = new ReportLayout();
			foreach (var line in lines.Skip(1))
			{
				int eq = line.IndexOf('=');
				if (eq < 0) continue;
				string key = line.Substring(0, eq).Trim(), value = line.Substring(eq + 1).Trim();
				switch (key)
				{
					case "Type": int.TryParse(value, out layout.ProjectType); break;
					case "Title": layout.Title = value; break;
					case "Table": layout.Table = value; break;
					case "Variables": layout.Variables = Split(value); break;
					case "Columns": layout.Columns = Split(value); break;
				}
			}
			return layout;
		}

		/// <summary>A DOM project as layout: its text objects' paragraphs, its table's id and data line fields.</summary>
		public static ReportLayout FromProject(DomNode project)
		{
			if (project == null) return null;
			var layout = new ReportLayout { Texts = new List<string>() };
			int.TryParse(project.Get("ProjectType"), out layout.ProjectType);
			if (project.Get("Variables") != null) layout.Variables = Split(project.Get("Variables"));
			foreach (var obj in project.Object("Objects").Items)
			{
				if (obj.Type == "Text")
					layout.Texts.AddRange(obj.Object("Paragraphs").Items.Select(p => p.Get("Contents")).Where(c => !string.IsNullOrEmpty(c)));
				foreach (var table in obj.Object("SubItems").Items.Where(i => i.Type == "Table"))
				{
					layout.Table = layout.Table ?? table.Get("TableId");
					layout.Columns = layout.Columns ?? new List<string>();
					foreach (var line in table.Object("Lines").Object("Data").Items)
						layout.Columns.AddRange(line.Object("Fields").Items.Select(f => f.Get("Contents")).Where(c => !string.IsNullOrEmpty(c)));
				}
			}
			return layout;
		}

		/// <summary>
		/// The layout as a DOM project: the title as a text object, the table (blank: the current table) with the columns as
		/// its data line's fields, the chosen variables as the project's Variables property.
		/// </summary>
		public DomNode ToProject()
		{
			var project = DomNode.NewProject(ProjectType);
			if (Variables != null) project.Properties["Variables"] = string.Join(";", Variables);
			var objects = project.Object("Objects");
			if (!string.IsNullOrEmpty(Title))
				objects.Insert(0, "Text").Object("Paragraphs").Insert(0, string.Empty).Properties["Contents"] = "\"" + Title + "\"";
			if (!string.IsNullOrEmpty(Table) || Columns != null)
			{
				var table = objects.Insert(objects.Items.Count, "ReportContainer").Object("SubItems").Insert(0, "Table");
				table.Properties["TableId"] = Table ?? string.Empty;
				var fields = table.Object("Lines").Object("Data").Insert(0, string.Empty).Object("Fields");
				foreach (string column in Columns ?? new List<string>())
					fields.Insert(fields.Items.Count, "Text").Properties["Contents"] = column;
			}
			return project;
		}

		private static List<string> Split(string value) => value.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(s => s.Trim()).ToList();

		public void Save(string path)
		{
			var lines = new List<string> { Header, "Type=" + ProjectType, "Title=" + Title, "Table=" + Table };
			if (Variables != null) lines.Add("Variables=" + string.Join(";", Variables));
			if (Columns != null) lines.Add("Columns=" + string.Join(";", Columns));
			string dir = Path.GetDirectoryName(Path.GetFullPath(path));
			Directory.CreateDirectory(dir);
			File.WriteAllLines(path, lines);
		}
	}
}
