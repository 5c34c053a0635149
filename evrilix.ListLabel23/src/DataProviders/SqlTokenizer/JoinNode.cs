namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    /// <summary>
    /// A JOIN statement.
    /// </summary>
    public sealed class JoinNode : SqlNodeBase
    {
    }
}
