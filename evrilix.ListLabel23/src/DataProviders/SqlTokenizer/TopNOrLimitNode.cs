namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// Class representing the typing of the (optional) Limitation.  It can appear after the SELECT or later at the end of the query.
    /// </summary>
    public sealed class TopNOrLimitNode : SqlNodeBase
    {
        public int? Value { get; private set; }

        public override void Init(AstContext context, ParseTreeNode parseNode)
        {
            base.Init(context, parseNode);

            // A value is read only when there are exactly two children, the keyword and a number;
            // otherwise Value stays null.
            if (parseNode.ChildNodes.Count == 2)
            {
                var numToken = parseNode.ChildNodes[1].Token;
                // A bare number arrives as a token; a bracketed one such as (15) has no token and
                // is read from its NumberInBracketsNode.
                if (numToken != null)
                {
                    this.Value = (int)numToken.Value;
                }
                else
                {
                    if (parseNode.ChildNodes[1].AstNode is NumberInBracketsNode)
                    {
                        this.Value = ((NumberInBracketsNode)(parseNode.ChildNodes[1].AstNode)).NumberValue;
                    }
                }
            }
        }
    }
}
