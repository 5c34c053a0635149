/*
 * Exposes XML elements as rows and columns of a table data source. XmlTableRow builds its column
 * list lazily from a cloned XPathNavigator. It either flattens nested elements into dotted column
 * names or maps attributes, leaf elements and text directly. Each XmlTableColumn infers a CLR type
 * for its value from a pre-parse hook, the schema type or by probing, and records it in a
 * per-table XmlColumnCache owned by the provider. Later rows of the same table reuse the cached
 * type, fall back to string and retype the cache entry when conversion fails, and are padded with
 * DBNull columns they lack. Child tables get a navigation id chained from the parent table's id
 * and the record number, and XmlExpressionCache compiles each XPath string once against a
 * namespace resolver.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Schema;
using System.Xml.XPath;

namespace evrilix.ListLabel23.DataProviders
{
  /// <summary>
  /// Wraps one XML element of a table and produces its columns on demand; which columns appear
  /// depends on the provider's flattening settings and on the table's UsedIdentifiers filter.
  /// </summary>
  internal class XmlTableRow : ITableRow
  {
    #region Consturctors
    #region Public Constructors
    public XmlTableRow(XmlDataProvider provider, XPathNavigator item, XmlTable table, int record)
    {
      // The navigator is cloned so the row keeps pointing at its element even when the caller
      // moves its own navigator on to the next record.
      _item = item.Clone();
      _provider = provider;
      _table = table;
      // The record index, joined to the table's NavigationId, forms the row's __LL__ID value and
      // the NavigationId of its child tables.
      _record = record;
    }
    #endregion Public Constructors
    #endregion Consturctors

    #region Members
    #region Private
    XPathNavigator _item;
    XmlDataProvider _provider;
    XmlTable _table;
    int _record;
    /// <summary>
    /// Stays null until Columns is first read or InitColumns is called; each InitColumns call
    /// replaces it with a fresh list.
    /// </summary>
    List<ITableColumn> _columns;
    #endregion Private
    #endregion Members

    #region Properties
    #region Public Properties
    /// <summary>
    /// GetParentRow throws NotSupportedException, so callers must check this flag before navigating
    /// upward.
    /// </summary>
    public bool SupportsGetParentRow => false;

    public string TableName => _table.TableName;
    #endregion Public Properties
    #endregion Properties

    #region Methods

    #region Internal Methods
    /// <summary>
    /// Recursively turns a node and its non-table descendants into columns named by dotted paths.
    /// For example, &lt;Size unit="cm"&gt;5&lt;/Size&gt; under an item yields "Size.unit" from the
    /// attribute, and "Size." plus ValueFieldName from the text, because the attribute forces the
    /// value-field suffix.
    /// </summary>
    internal void PassFlattenedNode(XPathNavigator navigator, string tableName, string path)
    {
      bool hasAttributes = false;
      LlFieldType fieldType = LlFieldType.Unknown;

      // HasAttributes also passes back a field type through its ref argument; that type is reused
      // for the attribute columns and for this node's text column.
      hasAttributes = XmlDataProvider.HasAttributes(navigator, ref fieldType, false);

      if (hasAttributes)
      {
        // A clone walks the attributes so the caller's navigator stays on the element for the
        // child walk below.
        XPathNavigator attribute = navigator.Clone();
        attribute.MoveToFirstAttribute();

        do
        {
          string newPath = _provider.GetLLSafeEntry(attribute.Name);
          newPath = String.IsNullOrEmpty(path) ? newPath : path + "." + newPath;
          // A null UsedIdentifiers means no filter; otherwise only listed names become columns.
          if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(newPath))
          {
            _columns.Add(new XmlTableColumn(_provider, tableName, newPath, attribute, fieldType));
          }
        } 
        while (attribute.MoveToNextAttribute());
      }

      if (navigator.HasChildren)
      {
        XPathNavigator nav = navigator.Clone();
        nav.MoveToFirstChild();
        do
        {
          switch (nav.NodeType)
          {            
            case XPathNodeType.Element:
              {
                // Child elements the provider already knows as a table are skipped, so they are
                // not flattened into this row.
                if (((IDataProvider)_provider).GetTable(_provider.GetLLSafeEntry(nav.Name)) == null)
                {
                  string newPath = String.IsNullOrEmpty(path) ? _provider.GetLLSafeEntry(nav.Name) : path + "." + _provider.GetLLSafeEntry(nav.Name);
                  LlFieldType childFieldType = LlFieldType.Unknown;
                  bool childHasAttributes = XmlDataProvider.HasAttributes(nav, ref childFieldType, false);

                  // An element with content or attributes is descended into with the longer path;
                  // an empty one without attributes becomes a column only when all three provider
                  // flags allow it.
                  if (nav.HasChildren | childHasAttributes)
                  {
                    PassFlattenedNode(nav, tableName, newPath);
                  }
                  else if (_provider.FlattenStructure && !_provider.ParseFirstElementOnly && _provider.RegisterEmptyNodesAsColumnsWhenFlattening)
                  {
                    _columns.Add(new XmlTableColumn(_provider, tableName, newPath, nav, childFieldType));
                  }
                }
              }
              break;

            case XPathNodeType.Text:
              string columnName = string.Empty;
              // With no attributes and FlattenNodesWithNoAttributes set, the text takes the
              // element's path as its column name, e.g. "Size" rather than "Size." plus
              // ValueFieldName; at the top level the element's own name is used.
              if (!hasAttributes && _provider.FlattenNodesWithNoAttributes)
              {
                columnName = String.IsNullOrEmpty(path) ? navigator.Name : path;
              }
              else
              {
                columnName = String.IsNullOrEmpty(path) ? _provider.ValueFieldName : path + "." + _provider.ValueFieldName;
              }

              if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(columnName))
              {
                _columns.Add(new XmlTableColumn(_provider, tableName, columnName, nav, fieldType));
              }

              break;

            default: break;
          }
        } 
        while (nav.MoveToNext());
      }
    }

    /// <summary>
    /// Builds the row's column list, through PassFlattenedNode for flat items and otherwise from
    /// attributes, leaf child elements and direct text. With forStructureParsing set, padding from
    /// the cache is skipped, so the list reflects only this record's own content.
    /// </summary>
    internal void InitColumns(bool forStructureParsing)
    {
      _columns = new List<ITableColumn>();
      XPathNavigator nav = _item.Clone();

      if (_provider.ItemIsFlat(nav.Name))
      {
        PassFlattenedNode(nav, this.TableName, string.Empty);
      }
      else
      {
        LlFieldType fieldType = LlFieldType.Unknown;
        // Attribute columns here use the attribute name alone, unlike the dotted names of the
        // flattened path.
        bool attributesAsColumns = XmlDataProvider.HasAttributes(_item, ref fieldType, false);
        if (attributesAsColumns)
        {
          XPathNavigator attribute = _item.Clone();
          attribute.MoveToFirstAttribute();

          do
          {
            if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(_provider.GetLLSafeEntry(attribute.Name)))
            {
              _columns.Add(new XmlTableColumn(_provider, TableName, attribute, fieldType));
            }
          } while (attribute.MoveToNextAttribute());
        }

        if (nav.HasChildren)
        {
          nav.MoveToFirstChild();
          do
          {
            fieldType = LlFieldType.Unknown;
            // Only child elements without attributes become columns; elements with attributes, and
            // elements whose first child is an element, add no column to this row.
            if (nav.NodeType == XPathNodeType.Element && !XmlDataProvider.HasAttributes(nav, ref fieldType, false))
            {
              XPathNavigator childNav = nav.Clone();
              if (childNav.HasChildren)
              {
                childNav.MoveToFirstChild();
                // Only the first child is checked, so an element starting with text counts as a
                // value column.
                if (childNav.NodeType != XPathNodeType.Element)
                {
                  if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(nav.Name))
                  {
                    _columns.Add(new XmlTableColumn(_provider, TableName, nav, fieldType));
                  }
                }
              }
              else
              {
                if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(nav.Name))
                {
                  // An empty element goes through the probing constructor without a field type, so
                  // a cached column or probing decides its type.
                  _columns.Add(new XmlTableColumn(_provider, TableName, nav.Name, nav));
                }
              }
            }
            else if (nav.NodeType == XPathNodeType.Text)
            {
              // Text directly under the item is stored under ValueFieldName, so the filter is
              // checked against that name.
              if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(_provider.ValueFieldName))
              {
                _columns.Add(new XmlTableColumn(_provider, TableName, nav, fieldType));
              }
            }
          } while (nav.MoveToNext());
        }
      }


      StringBuilder sb = new StringBuilder();
      sb.Append(this._table.NavigationId);
      sb.Append(".");
      sb.Append(this._record);

      // Every row gets this synthetic id: for NavigationId "X" and record 2 it is "X.2". A child
      // table built from that row has NavigationId "X.2", so its record 0 yields "X.2.0".
      _columns.Add(new XmlTableColumn(_provider, TableName, "__LL__ID", typeof(string), sb.ToString()));


      // This handles the case that the first record may miss columns in its relations.
      if(!forStructureParsing)
      { 
        // -1 means the cache has no entry for this table yet, so there is nothing to pad against.
        int columnCount = _provider.ColumnCache.GetColumnCount(TableName);
        if (columnCount != -1)
        {
          // Padding only runs when this row has fewer columns than the cache knows for the table.
          if (_columns.Count < columnCount)
          {
            // Columns were already parsed.
            List<ITableColumn> missingColumns = _provider.ColumnCache.GetColumns(TableName);
            
            // Iterate over the missing columns to detect those that are really missing, i.e. not those that have been filtered out by the UsedIdentifiers.
            foreach (ITableColumn column in missingColumns)
            {
              string columnName = column.ColumnName;
              if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(columnName))
              {
                // Check if the column was already added for this row and is merely a different data type.
                object columnNameReference = _provider.NameTable.Get(columnName);
                ITableColumn foundColumn = null;
                foreach (var processedColumn in _columns)
                {
                  var processedColumnName = _provider.NameTable.Get(processedColumn.ColumnName);
                  if (ReferenceEquals(processedColumnName, columnNameReference))
                  {
                    foundColumn = processedColumn;
                    break;
                  }
                }
                if (foundColumn == null)
                {
                  // The placeholder keeps the cached column's data type with DBNull content, so
                  // rows lacking a value still expose the column.
                  _columns.Add(new XmlTableColumn(_provider, TableName, columnName, column.DataType, DBNull.Value));
                }
              }
            }
          }
        }
      }
    }
    #endregion Internal Methods

    #region Private Methods
    /// <summary>
    /// Depth-first search below root for the first element named like the unsafe form of tableName.
    /// It returns the navigator whose child has that name, i.e. the match's parent, or null when no
    /// descendant matches.
    /// </summary>
    XPathNavigator GetNavigatorForTable(string tableName, XPathNavigator root)
    {
      XPathNavigator nav = root.Clone();
      // Table names are held in sanitized form, so they are mapped back to the raw XML name before
      // comparison with node names.
      tableName = _provider.TryGetLLUnSafeEntry(tableName);

      if (nav.HasChildren)
      {
        nav.MoveToFirstChild();
        do
        {
          if (nav.Name == tableName)
          {
            return root;
          }
          else
          {
            XPathNavigator result = this.GetNavigatorForTable(tableName, nav);
            if (result != null)
            {
              return result;
            }
          }
        } while (nav.MoveToNext());
      }
      return null;
    }
    #endregion Private Methods

    #endregion Methods

    #region Interface Implementations

    #region ITableRow
    #region Properties
    /// <summary>
    /// The first read builds the columns with padding enabled; later reads return a read-only view
    /// of the same list.
    /// </summary>
    public System.Collections.ObjectModel.ReadOnlyCollection<ITableColumn> Columns
    {
      get
      {
        if (_columns == null)
        {
          this.InitColumns(false);
        }

        return _columns.AsReadOnly();
      }
    }

    #endregion Properties
    #region Methods
    /// <summary>
    /// The child table's NavigationId is this table's NavigationId, a dot and this record, and this
    /// row's table is passed as its parent.
    /// </summary>
    public ITable GetChildTable(ITableRelation relation)
    {
      if (_provider.FlattenStructure)
      {
        // When flattening, the child table is rooted at the parent of the first descendant named
        // after it, which may lie several levels down; a null from the search is passed on as is.
        return new XmlTable(_provider, GetNavigatorForTable(relation.ChildTableName, _item), relation.ChildTableName, string.Format("{0}.{1}", this._table.NavigationId, this._record), _table);
      }
      else
      {
        return new XmlTable(_provider, _item, relation.ChildTableName, string.Format("{0}.{1}", this._table.NavigationId, this._record), _table);
      }
    }

    public ITableRow GetParentRow(ITableRelation relation)
    {
      throw new NotSupportedException();
    }
    #endregion Methods
    #endregion ITableRow

    #endregion Interface Implementations
  }

  /// <summary>
  /// Holds one value of a row with its column name, CLR type and field type; constructing a column
  /// also registers or changes the table's entry in the provider's column cache.
  /// </summary>
  [System.Diagnostics.DebuggerDisplay("ColumnName: {ColumnName}; Content: {Content}; DataType: {DataType}; FieldType: {FieldType}")]
  internal class XmlTableColumn : ITableColumn
  {
    /// <summary>
    /// May hold a typed value, a raw string, null for an empty non-string value, or DBNull for
    /// padded columns.
    /// </summary>
    private Object _content;

    #region Constructors
    #region Public Constructors
    /// <summary>
    /// Chains to the probing constructor with the node's own name. For field types other than
    /// Boolean, Date, Numeric and Date_Localized, it then replaces the probed value with the raw
    /// string and retypes the cached column as string.
    /// </summary>
    public XmlTableColumn(XmlDataProvider provider, string tableName, XPathNavigator node, LlFieldType fieldType) : this(provider, tableName, node.Name, node)
    {
      this.FieldType = fieldType;
      if (fieldType != LlFieldType.Unknown)
      {
        switch (fieldType)
        {
          case LlFieldType.Boolean:
            break;

          case LlFieldType.Date:
            break;

          case LlFieldType.Numeric:
            break;

          case LlFieldType.Date_Localized:
            break;

          default:
            _content = node.Value;
            provider.ColumnCache.ChangeColumnType(tableName, this.ColumnName, typeof(string));
            break;
        }
      }
    }

    /// <summary>
    /// Unlike the constructor above, Date_Localized is not listed here and so falls to the
    /// raw-string branch, while Unknown keeps the probed value.
    /// </summary>
    public XmlTableColumn(XmlDataProvider provider, string tableName, string columnName, XPathNavigator node, LlFieldType fieldType) : this(provider, tableName, columnName, node)
    {
      this.FieldType = fieldType;
      switch (fieldType)
      {
        case LlFieldType.Unknown:
          break;

        case LlFieldType.Boolean:
          break;

        case LlFieldType.Date:
          break;

        case LlFieldType.Numeric:
          break;

        default:
          _content = node.Value;
          provider.ColumnCache.ChangeColumnType(tableName, this.ColumnName, typeof(string));
          break;
      }
    }

    /// <summary>
    /// Used for fixed-value columns such as __LL__ID, DBNull placeholders and the replacement entry
    /// in ChangeColumnType; it adds itself to the cache only when the table has no column of that
    /// name yet.
    /// </summary>
    public XmlTableColumn(XmlDataProvider provider, string tableName, string columnName, Type dataType, object content)
    {
      this.ColumnName = provider.GetLLSafeEntry(columnName);
      this.DataType = dataType;
      this._content = content;
      this.FieldType = LlFieldType.Unknown;
      if (provider.ColumnCache.GetColumnForTable(tableName, this.ColumnName) == null)
      {
        provider.ColumnCache.AddColumn(tableName, this);
      }
    }

    /// <summary>
    /// Decides type and content in this order: a cached column of the same name, then the pre-parse
    /// hook, then the schema type, then probing.
    /// </summary>
    public XmlTableColumn(XmlDataProvider provider, string tableName, string columnName, XPathNavigator node)
    {
      this.ColumnName = provider.GetLLSafeEntry(columnName);
      this.FieldType = LlFieldType.Unknown;

      // A name that sanitizes to empty falls back to ValueFieldName, as happens for a text node,
      // whose Name is empty.
      if (String.IsNullOrEmpty(this.ColumnName))
      {
        this.ColumnName = provider.ValueFieldName;
      }

      ITableColumn cachedColumn = provider.ColumnCache.GetColumnForTable(tableName, this.ColumnName);
      if (cachedColumn != null)
      {
        // Reusing the cached type keeps rows consistent with the first row that introduced this
        // column.
        this.DataType = cachedColumn.DataType;
        if (this.DataType == typeof(string))
        {
          this._content = node.Value;
        }
        else
        {
          try
          {
            // An empty value in a non-string column becomes null instead of raising a conversion
            // error.
            if (node.Value == string.Empty && this.DataType != typeof(string))
            {
              this._content = null;
            }
            else
            {
              this._content = node.ValueAs(this.DataType);
            }
          }
          catch (FormatException)
          {
            // On a failed conversion the content becomes the raw string and the cached column is
            // re-created as string, so later rows of this table read it as string. For example, a
            // cached long column meeting "n/a" switches here.
            this._content = node.ValueAs(typeof(string));
            provider.ColumnCache.ChangeColumnType(tableName, this.ColumnName, typeof(string));
          }
          catch (InvalidCastException)
          {
            this._content = node.ValueAs(typeof(string));
            provider.ColumnCache.ChangeColumnType(tableName, this.ColumnName, typeof(string));
          }
          catch (OverflowException)
          {
            this._content = node.ValueAs(typeof(string));
            provider.ColumnCache.ChangeColumnType(tableName, this.ColumnName, typeof(string));
          }
        }
      }
      else
      {
        Type dataType = this.DataType;
        // The hook may supply both type and content; when it returns true they are used as given
        // and cached without any probing.
        if (provider.OnPreParseXPathNavigator(node, ref dataType, ref _content))
        {
          this.DataType = dataType;
          provider.ColumnCache.AddColumn(tableName, this);
        }
        else
        {
          if (node.SchemaInfo != null && node.SchemaInfo.SchemaType != null)
          {
            // When schema validation info is present, the declared XML Schema type decides the CLR
            // type and no probing happens.
            switch (node.SchemaInfo.SchemaType.Datatype.TypeCode)
            {
              // Floating point
              case XmlTypeCode.Float:
              case XmlTypeCode.Double:
                _content = node.ValueAsDouble;
                DataType = typeof(double);
                provider.ColumnCache.AddColumn(tableName, this);
                return;

              case XmlTypeCode.Decimal:
                _content = node.ValueAs(typeof(decimal));
                DataType = typeof(decimal);
                provider.ColumnCache.AddColumn(tableName, this);
                return;

              // Numbers - Optimize for Integers
              case XmlTypeCode.Integer:
              // Every XML Schema integer type, signed or unsigned, maps to long.
              case XmlTypeCode.NonPositiveInteger:
              case XmlTypeCode.NegativeInteger:
              case XmlTypeCode.Long:
              case XmlTypeCode.Int:
              case XmlTypeCode.Short:
              case XmlTypeCode.Byte:
              case XmlTypeCode.NonNegativeInteger:
              case XmlTypeCode.UnsignedLong:
              case XmlTypeCode.UnsignedInt:
              case XmlTypeCode.UnsignedShort:
              case XmlTypeCode.UnsignedByte:
              case XmlTypeCode.PositiveInteger:
                _content = node.ValueAsLong;
                DataType = typeof(long);
                provider.ColumnCache.AddColumn(tableName, this);
                return;

              case XmlTypeCode.DateTime:
              case XmlTypeCode.Time:
              case XmlTypeCode.Date:
                _content = node.ValueAsDateTime;
                DataType = typeof(DateTime);
                provider.ColumnCache.AddColumn(tableName, this);
                return;

              case XmlTypeCode.Boolean:
                _content = node.ValueAsBoolean;
                DataType = typeof(System.Boolean);
                provider.ColumnCache.AddColumn(tableName, this);
                return;

              default:
                // Any other schema type is kept as the raw string.
                _content = node.Value;
                DataType = typeof(string);
                provider.ColumnCache.AddColumn(tableName, this);
                return;
            }
          }
          else
          {
            // number check
            try
            {
              // Probing takes the first of long, double, DateTime and bool that parses. "42"
              // becomes long; "4.5" fails as long and becomes double; a 20-digit number overflows
              // long and becomes double; "true" fails the first three and becomes bool. So "1" and
              // "0" become long, never bool.
              _content = node.ValueAsLong;
              DataType = typeof(long);
              provider.ColumnCache.AddColumn(tableName, this);
            }
            catch (Exception longException) when (longException is FormatException || longException is OverflowException)
            {
              try
              {
                _content = node.ValueAsDouble;
                DataType = typeof(double);
                provider.ColumnCache.AddColumn(tableName, this);
              }
              catch (Exception doubleException) when (doubleException is FormatException || doubleException is OverflowException)
              {
                try
                {
                  _content = node.ValueAsDateTime;
                  DataType = typeof(DateTime);
                  provider.ColumnCache.AddColumn(tableName, this);
                }
                catch (FormatException)
                {
                  try
                  {
                    _content = node.ValueAsBoolean;
                    DataType = typeof(System.Boolean);
                    provider.ColumnCache.AddColumn(tableName, this);
                  }
                  catch (FormatException)
                  {
                    // When nothing parses, the node's TypedValue is kept and its runtime type
                    // becomes the column type.
                    this._content = node.TypedValue;
                    this.DataType = node.TypedValue.GetType();
                    provider.ColumnCache.AddColumn(tableName, this);
                  }
                }
              }
            }
          }
        }
      }
    }
    #endregion Public Constructors
    #endregion Constructors

    #region Interface Implementations

    #region ITableColumn
    #region Properties
    /// <summary>
    /// Set in the constructors from the sanitized name; the cache uses it as its key.
    /// </summary>
    public string ColumnName { get; private set; }

    public Type DataType { get; private set; }

    public LlFieldType FieldType { get; private set; }

    public object Content
    {
      get { return this._content; }
    }
    #endregion Properties
    #endregion ITableColumn

    #endregion Interface Implementations
  }

  /// <summary>
  /// A table name paired with the navigator of its parent item and a navigation id.
  /// </summary>
  [System.Diagnostics.DebuggerDisplay("TableName: {TableName}, ParentItem: {ParentItem}, NavigationId: {NavigationId}")]
  internal sealed class FlatItem
  {
    public string TableName { get; set; }
    public XPathNavigator ParentItem { get; set; }
    public string NavigationId { get; set; }
  }

  /// <summary>
  /// Items are inserted at the front, so lookups see the most recently added entry first.
  /// </summary>
  internal sealed class FlatItemList : List<FlatItem>
  {
    public void AddItem(string itemName, XPathNavigator parentItem, string navigationId)
    {
      this.Insert(0, new FlatItem { TableName = itemName, ParentItem = parentItem, NavigationId = navigationId });
    }

    /// <summary>
    /// Removes only the first match, which is the most recently added item with that name; unknown
    /// names are ignored.
    /// </summary>
    public void RemoveItem(string itemName)
    {
      FlatItem itemToRemove = null;
      foreach (FlatItem item in this)
      {
        if (item.TableName == itemName)
        {
          itemToRemove = item;
          break;
        }
      }
      if (itemToRemove != null)
      {
        this.Remove(itemToRemove);
      }
    }

    public bool ContainsItem(string itemName)
    {
      foreach (FlatItem item in this)
      {
        if (item.TableName == itemName)
        {
          return true;
        }
      }
      return false;
    }
  }

  /// <summary>
  /// <see cref="XmlDataProvider.OnGetNodeType"/> event data
  /// </summary>

  public sealed class GetNodeTypeEventArgs : EventArgs
  {
    /// <summary>
    /// Initializes a new instance of <see cref="GetNodeTypeEventArgs"/>
    /// </summary>
    private GetNodeTypeEventArgs() { }

    /// <summary>
    /// Initializes a new instance of <see cref="GetNodeTypeEventArgs"/>
    /// </summary>
    /// <param name="node"><see cref="XPathNavigator" /> representing the XmlNode</param>
    /// <param name="defaultNodeType">The default <see cref="NodeType" /> of the node</param>
    public GetNodeTypeEventArgs(XPathNavigator node, NodeType defaultNodeType)
    {
      // The default type stays unless an event handler sets NodeType.
      NodeType = defaultNodeType;
      Node = node;
    }

    /// <summary>
    /// Gets the node this event was fired for
    /// </summary>
    public XPathNavigator Node { get; internal set; }

    /// <summary>
    /// Gets or sets the <see cref="NodeType" /> of the <see cref="Node"/>
    /// </summary>
    public NodeType NodeType { get; set; }
  }

  /// <summary>
  /// <see cref="XmlDataProvider.OnPreParseXPathNavigator"/> event data
  /// </summary>

  public sealed class PreParseXPathNavigatorEventArgs : EventArgs
  {
    /// <summary>
    /// Initializes a new instance of <see cref="PreParseXPathNavigatorEventArgs"/> <see cref="EventArgs"/>
    /// </summary>
    public PreParseXPathNavigatorEventArgs(XPathNavigator navigator)
    {
      Navigator = navigator;
    }

    private PreParseXPathNavigatorEventArgs() { }

    /// <summary>
    /// Gets the <see cref="XPathNavigator"/> this event was fired for
    /// </summary>
    public XPathNavigator Navigator { get; internal set; }

    /// <summary>
    /// Gets or sets the data type as which the value of the <see cref="Navigator"/> will be considered before
    /// the provider probes the data.
    /// </summary>
    public Type ParsedType { get; set; }

    /// <summary>
    /// Gets or sets the contents or value of the <see cref="Navigator"/>
    /// </summary>
    public object ParsedContent { get; set; }

    /// <summary>
    /// Gets or sets a value indicating whether the provider skips its own XPathNavigator parsing. If set
    /// to true, the value is used directly for the column
    /// </summary>
    public bool SkipDefaultProcessing { get; set; }
  }

  /// <summary>
  /// Per-table map from column name to the first column seen with that name. XmlTableColumn
  /// constructors read types from it and write to it, and it feeds the provider's name table.
  /// </summary>
  internal class XmlColumnCache
  {
    /// <summary>
    /// Static, so a single lock is shared by every cache instance; writes to the inner dictionaries
    /// go through it.
    /// </summary>
    private static object _lock = new object();

    /// <summary>
    /// The outer key is the table name, the inner key the sanitized column name.
    /// </summary>
    private ConcurrentDictionary<string, Dictionary<string, ITableColumn>> _columnCacheDictionary;
    private XmlDataProvider _provider;

    public XmlColumnCache(XmlDataProvider provider)
    {
      _provider = provider;
      _columnCacheDictionary = new ConcurrentDictionary<string, Dictionary<string, ITableColumn>>();
    }

    /// <summary>
    /// Returns null when either the table or the column is unknown.
    /// </summary>
    public ITableColumn GetColumnForTable(string tableName, string columnName)
    {
      if (!this._columnCacheDictionary.TryGetValue(tableName, out var values)) return null;

      if (!values.TryGetValue(columnName, out var column)) return null;

      return column;
    }

    /// <summary>
    /// Replaces a cached column with a new one of newType that keeps the old content, and does
    /// nothing for unknown names. The old entry must be removed first because AddColumn ignores
    /// names already present. The new column registers itself through the provider's ColumnCache;
    /// re-entering the lock on the same thread is allowed by Monitor.
    /// </summary>
    public void ChangeColumnType(string tableName, string columnName, Type newType)
    {
      lock (_lock)
      {
        if (!_columnCacheDictionary.TryGetValue(tableName, out var values)) return;
        if (!values.TryGetValue(columnName, out var column)) return;

        values.Remove(columnName);
        new XmlTableColumn(this._provider, tableName, columnName, newType, column.Content);
      }
    }

    /// <summary>
    /// -1 tells an unknown table apart from a known table with no columns, which returns 0.
    /// </summary>
    public int GetColumnCount(string tableName)
    {
      if (!this._columnCacheDictionary.TryGetValue(tableName, out var columns))
      {
        return -1;
      }
      return columns.Values.Count;
    }

    public List<ITableColumn> GetColumns(string tableName)
    {
      if (!this._columnCacheDictionary.TryGetValue(tableName, out var columns))
      {
        return null;
      }
      // Returns a copy, so callers can iterate it while new columns are added to the cache.
      return new List<ITableColumn>(columns.Values);
    }

    /// <summary>
    /// The first column stored under a name wins and later ones with that name are ignored, so
    /// changing a type needs ChangeColumnType. Each newly stored name is also added to the
    /// provider's name table.
    /// </summary>
    public void AddColumn(string tableName, ITableColumn column)
    {
      lock (_lock)
      {
        if (!_columnCacheDictionary.TryGetValue(tableName, out var values))
        {
          _columnCacheDictionary[tableName] = new Dictionary<string, ITableColumn>();
          _columnCacheDictionary[tableName].Add(column.ColumnName, column);
          _provider.NameTable.Add(column.ColumnName);
        }
        else
        {
          if (!values.ContainsKey(column.ColumnName))
          {
            values.Add(column.ColumnName, column);
            _provider.NameTable.Add(column.ColumnName);
          }
        }
      }
    }
  }

  /// <summary>
  /// Compiles each XPath string once and hands back the same compiled expression for later requests
  /// with the identical string.
  /// </summary>
  internal class XmlExpressionCache
  {
    Dictionary<string, XPathExpression> _expressionCache;
    XPathNavigator _compiler = null;
    IXmlNamespaceResolver _resolver;

    public XmlExpressionCache(IXmlNamespaceResolver resolver)
    {
      _expressionCache = new Dictionary<string, XPathExpression>();
      XmlDocument doc = new XmlDocument();
      // A navigator over an empty document serves only as the compiler; compiling does not read
      // its content.
      _compiler = doc.CreateNavigator();
      _resolver = resolver;
    }

    public XPathExpression GetExpression(string xpath)
    {
      XPathExpression retVal;
      if (!_expressionCache.TryGetValue(xpath, out retVal))
      {
        retVal = _compiler.Compile(xpath);
        // Binding the resolver lets namespace prefixes in the expression resolve when it is
        // evaluated.
        retVal.SetContext(_resolver);
        _expressionCache.Add(xpath, retVal);
      }
      return retVal;
    }
  }
}
