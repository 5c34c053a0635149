namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    /// <summary>
    /// A UNION statement.
    /// </summary>
    public sealed class UnionNode : SqlNodeBase
    {
    }
}
