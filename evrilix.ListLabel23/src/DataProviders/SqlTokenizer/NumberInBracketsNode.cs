namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// A node containing a single number in brackets e.g. (15).
    /// </summary>
    public sealed class NumberInBracketsNode : SqlNodeBase
    {
        public override void Init(AstContext context, ParseTreeNode parseNode)
        {
            base.Init(context, parseNode);
            // The number is taken as the second child, after the opening bracket; a token value
            // that is not a boxed int makes this cast throw.
            this.NumberValue = (int)parseNode.ChildNodes[1].Token.Value;
        }

        public int NumberValue { get; private set; }
    }
}
