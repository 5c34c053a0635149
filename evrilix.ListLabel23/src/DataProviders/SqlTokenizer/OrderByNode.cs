/*
 * Narrows an ORDER BY clause's span to start at its third child, so GetInnerText skips the first
 * two children.
 */
namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// A ORDER BY statement.
    /// </summary>
    public sealed class OrderByNode : SqlNodeBase
    {
        public override void Init(AstContext context, ParseTreeNode parseNode)
        {
            if (parseNode.ChildNodes.Count < 3)
            {
                base.Init(context, parseNode);
                return;
            }

            // For example, a clause spanning 60..90 whose third child starts at 69 gets a span
            // starting at 69 with length 21; with fewer than three children the whole span is
            // kept.
            this.Span = new SourceSpan(parseNode.ChildNodes[2].Span.Location, parseNode.Span.EndPosition - (parseNode.ChildNodes[2].Span.Location.Position));
        }
    }
}
