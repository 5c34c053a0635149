// Stand-in for the report engine's project object model: a plain tree of nodes with named string properties,
// named sub-objects and an ordered list of items, kept per handle, saved to and loaded from the stand-in's own
// project file (XML) and read by ReportLayout so a project edited through it prints with what was set.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace ReportEngine
{
	public sealed class DomNode
	{
		public const int ErrUnknownProperty = -56;
		private static readonly Dictionary<IntPtr, DomNode> Handles = new Dictionary<IntPtr, DomNode>();
		private static long _next;

		public string Type;
		public readonly Dictionary<string, string> Properties = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
		public readonly Dictionary<string, DomNode> Objects = new Dictionary<string, DomNode>(StringComparer.OrdinalIgnoreCase);
		public readonly List<DomNode> Items = new List<DomNode>();
		private IntPtr _handle;

		public DomNode(string type) { Type = type ?? string.Empty; }

		public IntPtr Handle
		{
			get
			{
				lock (Handles)
				{
					if (_handle == IntPtr.Zero) Handles[_handle = (IntPtr)(++_next)] = this;
					return _handle;
				}
			}
		}

		public static DomNode FromHandle(IntPtr handle)
		{
			lock (Handles) return Handles.TryGetValue(handle, out DomNode node) ? node : null;
		}

		/// <summary>A named sub-object; the engine makes it on first use (its schema is open).</summary>
		public DomNode Object(string name)
		{
			if (!Objects.TryGetValue(name, out DomNode node)) Objects[name] = node = new DomNode(name);
			return node;
		}

		public DomNode Insert(int index, string type)
		{
			var node = new DomNode(type);
			Items.Insert(Math.Max(0, Math.Min(index, Items.Count)), node);
			return node;
		}

		public string Get(string name) => Properties.TryGetValue(name, out string v) ? v : null;

		/// <summary>A new project: one region with an A4 paper (1/1000 mm), as the designer starts one.</summary>
		public static DomNode NewProject(int projectType)
		{
			var project = new DomNode("Project");
			project.Properties["ProjectType"] = projectType.ToString();
			var extent = project.Object("Regions").Insert(0, "Region").Object("Paper").Object("Extent");
			extent.Properties["Horizontal"] = "210000";
			extent.Properties["Vertical"] = "297000";
			return project;
		}

		public XElement ToXml(string tag, string name = null)
		{
			var e = new XElement(tag, new XAttribute("Type", Type));
			if (name != null) e.Add(new XAttribute("Name", name));
			e.Add(Properties.Select(p => new XElement("Property", new XAttribute("Name", p.Key), p.Value)));
			e.Add(Objects.Select(o => o.Value.ToXml("Object", o.Key)));
			e.Add(Items.Select(i => i.ToXml("Item")));
			return e;
		}

		public static DomNode FromXml(XElement e)
		{
			var node = new DomNode((string)e.Attribute("Type"));
			foreach (var p in e.Elements("Property")) node.Properties[(string)p.Attribute("Name")] = p.Value;
			foreach (var o in e.Elements("Object")) node.Objects[(string)o.Attribute("Name")] = FromXml(o);
			foreach (var i in e.Elements("Item")) node.Items.Add(FromXml(i));
			return node;
		}

		public const string RootTag = "ReportEngineProject";

		public void Save(string path)
		{
			Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
			ToXml(RootTag).Save(path);
		}

		/// <summary>The project in a file (a layout the designer wrote too), or null when the file is no project of the stand-in.</summary>
		public static DomNode Load(string path)
		{
			if (File.ReadLines(path).FirstOrDefault()?.Trim() == ReportLayout.Header) return ReportLayout.Load(path).ToProject();
			try
			{
				var root = XDocument.Load(path).Root;
				return root?.Name == RootTag ? FromXml(root) : null;
			}
			catch (System.Xml.XmlException) { return null; }
		}

		/// <summary>Every node below this one, depth first.</summary>
		public IEnumerable<DomNode> Descendants() =>
			Objects.Values.Concat(Items).SelectMany(n => new[] { n }.Concat(n.Descendants()));
	}
}
