namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    /// <summary>
    /// Is used as a flag class to differenziate between a alias name and a column definition.
    /// </summary>
    public sealed class ColumnRef : SqlNodeBase
    {
    }
}
