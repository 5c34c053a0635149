namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// A base class for all Sql Ast-Nodes containing information about the range in the original query. 
    /// </summary>
    public class SqlNodeBase : IAstNodeInit
    {
        public SourceSpan Span { get; set; }

        /// <summary>
        /// Records the span and registers this object as the parse node's AST node, so parent nodes
        /// can find it through ChildNodes[i].AstNode.
        /// </summary>
        public virtual void Init(AstContext context, ParseTreeNode parseNode)
        {
            this.Span = parseNode.Span;
            parseNode.AstNode = this;
        }

        /// <summary>
        /// Cuts the node's range out of the query text given and trims it; the text must be the one
        /// that was parsed, or the offsets point at the wrong characters.
        /// </summary>
        public string GetInnerText(string original)
        {
            return original.Substring(this.Span.Location.Position, this.Span.Length).Trim();
        }
    }
}
