// XmlDataProvider and XmlTable: the elements of an XML document as related tables.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml;
using System.Xml.XPath;

namespace evrilix.ListLabel23.DataProviders
{
  /// <summary>
  /// An XML document as tables: the elements below the document element that have attributes or child elements
  /// are tables (one row per element), related to the table of the element holding them. With FlattenStructure,
  /// an element that never repeats within its parent is no table: its values become dotted columns of its
  /// parent's row.
  /// </summary>
  public sealed class XmlDataProvider : IDataProvider
  {
    private readonly XPathNavigator _root;
    private readonly Dictionary<string, string> _unsafeNames = new Dictionary<string, string>();
    private List<ITable> _tables;
    private List<ITableRelation> _relations;

    public XmlDataProvider(IXPathNavigable document)
    {
      _root = document.CreateNavigator();
      _root.MoveToRoot();
      _root.MoveToFirstChild();
      while (_root.NodeType != XPathNodeType.Element && _root.MoveToNext()) { }
      ValueFieldName = "Value";
      NameTable = new NameTable();
      ColumnCache = new XmlColumnCache(this);
    }

    public bool FlattenStructure { get; set; }
    public bool FlattenNodesWithNoAttributes { get; set; }
    public bool ParseFirstElementOnly { get; set; }
    public bool RegisterEmptyNodesAsColumnsWhenFlattening { get; set; }

    /// <summary>Column name of an element's own text.</summary>
    public string ValueFieldName { get; set; }

    /// <summary>Lets the application type a value itself (SkipDefaultProcessing with ParsedType/ParsedContent).</summary>
    public event EventHandler<PreParseXPathNavigatorEventArgs> PreParseXPathNavigator;

    internal XmlNameTable NameTable { get; private set; }
    internal XmlColumnCache ColumnCache { get; private set; }

    internal bool OnPreParseXPathNavigator(XPathNavigator node, ref Type dataType, ref object content)
    {
      if (PreParseXPathNavigator == null) return false;
      var e = new PreParseXPathNavigatorEventArgs(node);
      PreParseXPathNavigator(this, e);
      if (!e.SkipDefaultProcessing) return false;
      dataType = e.ParsedType;
      content = e.ParsedContent;
      return true;
    }

    /// <summary>A name usable as identifier: characters other than letters, digits, "_" and "." (path separator) become "_".</summary>
    internal string GetLLSafeEntry(string name)
    {
      string safe = new string(name.Select(c => char.IsLetterOrDigit(c) || c == '_' || c == '.' ? c : '_').ToArray());
      if (safe != name) _unsafeNames[safe] = name;
      return safe;
    }

    internal string TryGetLLUnSafeEntry(string safeName) => _unsafeNames.TryGetValue(safeName, out string name) ? name : safeName;

    /// <summary>Rows of tables are flattened (their single child elements become dotted columns) with FlattenStructure.</summary>
    internal bool ItemIsFlat(string name) => FlattenStructure;

    internal static bool HasAttributes(XPathNavigator node, ref LlFieldType fieldType, bool includeNamespaces)
    {
      XPathNavigator nav = node.Clone();
      return nav.HasAttributes || (includeNamespaces && nav.MoveToFirstNamespace(XPathNamespaceScope.Local));
    }

    private static bool IsComplex(XPathNavigator node)
    {
      LlFieldType fieldType = LlFieldType.Unknown;
      return HasAttributes(node, ref fieldType, false) || node.SelectChildren(XPathNodeType.Element).Count > 0;
    }

    private void Init()
    {
      if (_tables != null) return;
      _tables = new List<ITable>();
      _relations = new List<ITableRelation>();
      var repeated = new HashSet<string>();
      foreach (XPathNavigator element in _root.SelectDescendants(XPathNodeType.Element, true))
        foreach (var group in element.SelectChildren(XPathNodeType.Element).Cast<XPathNavigator>().GroupBy(n => n.Name))
          if (group.Count() > 1) repeated.Add(group.Key);
      Discover(_root, null, repeated);
    }

    private void Discover(XPathNavigator container, string parentTable, HashSet<string> repeated)
    {
      foreach (XPathNavigator child in container.SelectChildren(XPathNodeType.Element))
      {
        if (!IsComplex(child)) continue;
        string name = GetLLSafeEntry(child.Name);
        if (parentTable != null && FlattenStructure && !repeated.Contains(child.Name))
        {
          Discover(child, parentTable, repeated);
          continue;
        }
        if (!_tables.Any(t => t.TableName == name))
          _tables.Add(new XmlTable(this, parentTable == null ? _root : null, name, "1", null));
        if (parentTable != null && !_relations.Any(r => r.ParentTableName == parentTable && r.ChildTableName == name))
          _relations.Add(new XmlTableRelation(parentTable + "2" + name, parentTable, name));
        Discover(child, name, repeated);
      }
    }

    bool IDataProvider.SupportsAnyBaseTable => false;

    ReadOnlyCollection<ITable> IDataProvider.Tables
    {
      get { Init(); return _tables.AsReadOnly(); }
    }

    ReadOnlyCollection<ITableRelation> IDataProvider.Relations
    {
      get { Init(); return _relations.AsReadOnly(); }
    }

    ITable IDataProvider.GetTable(string tableName)
    {
      Init();
      return _tables.FirstOrDefault(t => t.TableName == tableName);
    }

    ITableRelation IDataProvider.GetRelation(string relationName)
    {
      Init();
      return _relations.FirstOrDefault(r => r.RelationName == relationName);
    }
  }

  /// <summary>A relation between an element's table and the table of the elements it holds ("__LL__ID" of both).</summary>
  internal sealed class XmlTableRelation : ITableRelation
  {
    public XmlTableRelation(string relationName, string parentTableName, string childTableName)
    {
      RelationName = relationName;
      ParentTableName = parentTableName;
      ChildTableName = childTableName;
    }

    public string RelationName { get; private set; }
    public string ParentColumnName => "__LL__ID";
    public string ChildColumnName => "__LL__ID";
    public string ParentTableName { get; private set; }
    public string ChildTableName { get; private set; }
  }

  /// <summary>
  /// The elements named TableName directly below a container element (the document element for a base table, a
  /// parent row's element for a child table); NavigationId numbers the container for the rows' "__LL__ID".
  /// </summary>
  internal class XmlTable : ITable
  {
    private readonly XmlDataProvider _provider;
    private readonly XPathNavigator _container;

    public XmlTable(XmlDataProvider provider, XPathNavigator container, string tableName, string navigationId, XmlTable parentTable)
    {
      _provider = provider;
      _container = container;
      TableName = tableName;
      NavigationId = navigationId;
      UsedIdentifiers = parentTable?.UsedIdentifiers;
    }

    public string TableName { get; private set; }
    public string NavigationId { get; private set; }

    /// <summary>Column names to pass; null passes all.</summary>
    public ICollection<string> UsedIdentifiers { get; set; }

    private IEnumerable<XPathNavigator> Items =>
      _container == null ? Enumerable.Empty<XPathNavigator>() : _container.SelectChildren(_provider.TryGetLLUnSafeEntry(TableName), string.Empty).Cast<XPathNavigator>();

    public bool SupportsCount => true;
    public bool SupportsSorting => false;
    public bool SupportsAdvancedSorting => false;
    public bool SupportsFiltering => false;
    public void ApplySort(string sortDescription) => throw new NotSupportedException();
    public void ApplyFilter(string filter) => throw new NotSupportedException();
    public int Count => Items.Count();

    public IEnumerable<ITableRow> Rows
    {
      get
      {
        int record = 0;
        foreach (XPathNavigator item in Items)
          yield return new XmlTableRow(_provider, item, this, ++record);
      }
    }

    public ReadOnlyCollection<string> SortDescriptions => new List<string>().AsReadOnly();

    public ITableRow SchemaRow
    {
      get
      {
        XPathNavigator first = Items.FirstOrDefault();
        if (first == null) return null;
        var row = new XmlTableRow(_provider, first, this, 1);
        row.InitColumns(true);
        return row;
      }
    }
  }
}
