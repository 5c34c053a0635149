using System.Collections;


namespace evrilix.ListLabel23.DataProviders
{
  /// <summary>
  /// This is the base for tables built from object collections. ParentTable and SourcePropertyName
  /// link a child table to the property of its parent's objects.
  /// </summary>
  internal abstract class ObjectTable : ISupplyParentTable
  {
    internal IEnumerable Source{get; set;}
    
    internal IEnumerable ParentEnumerable{get; set;}

    /// <summary>
    /// Gets or sets the parent table.
    /// </summary>
    /// <value>
    /// The parent table.
    /// </value>
    public ISupplyParentTable ParentTable
    {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the property name of source-objects' property which holds the
    /// data source of this table.
    /// </summary>
    /// <value>
    /// The name of the source property.
    /// </value>
    public string SourcePropertyName
    {
      get;
      set;
    }

    protected ObjectTable()
    {}
  }
}
