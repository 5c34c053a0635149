/*
 * Narrows a FROM clause's span to start at its second child, so GetInnerText yields only the text
 * after the first child.
 */
namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// A FROM statement.
    /// </summary>
    public sealed class FromNode : SqlNodeBase
    {
        public override void Init(AstContext context, ParseTreeNode parseNode)
        {
            if (parseNode.ChildNodes.Count < 2)
            {
                base.Init(context, parseNode);
                return;
            }

            // For example, a clause spanning 10..30 whose second child starts at 15 gets a span
            // starting at 15 with length 15.
            this.Span = new SourceSpan(parseNode.ChildNodes[1].Span.Location, parseNode.Span.EndPosition - (parseNode.ChildNodes[1].Span.Location.Position));
        }
    }
}
