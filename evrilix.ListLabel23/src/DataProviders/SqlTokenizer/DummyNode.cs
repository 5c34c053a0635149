namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// A AstNode which does not provide a AstNode InnerNode property.
    /// </summary>
    public sealed class DummyNode : IAstNodeInit
    {
        /// <summary>
        /// Does nothing, so the parse node keeps no AST node of its own and callers see a null
        /// AstNode for it.
        /// </summary>
        void IAstNodeInit.Init(AstContext context, ParseTreeNode parseNode)
        {
        }
    }
}
