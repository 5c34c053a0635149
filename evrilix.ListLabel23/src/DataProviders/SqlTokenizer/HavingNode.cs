/*
 * Narrows a HAVING clause's span to start at its second child, so GetInnerText yields only the
 * text after the first child.
 */
namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// A HAVING statement.
    /// </summary>
    public sealed class HavingNode : SqlNodeBase
    {
        public override void Init(AstContext context, ParseTreeNode parseNode)
        {
            if (parseNode.ChildNodes.Count < 2)
            {
                base.Init(context, parseNode);
                return;
            }

            // For example, a clause spanning 50..80 whose second child starts at 57 gets a span
            // starting at 57 with length 23; with one child the whole span is kept.
            this.Span = new SourceSpan(parseNode.ChildNodes[1].Span.Location, parseNode.Span.EndPosition - (parseNode.ChildNodes[1].Span.Location.Position));
        }
    }
}
