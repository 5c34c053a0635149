/*
 * Records whether a select's type keyword is DISTINCT or ALL, compared case-insensitively.
 */
namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using System;
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// Class representing the typing of the Select (e.g. distinct or all).
    /// </summary>
    public sealed class SelectTypeNode : SqlNodeBase
    {
        public override void Init(AstContext context, ParseTreeNode parseNode)
        {
            base.Init(context, parseNode);

            // With no child, both flags stay false, just as they do on a node created without
            // Init.
            if (parseNode.ChildNodes.Count == 0)
            {
                return;
            }

            // Only the first child's token text is checked, so at most one flag is true.
            this.IsDistinct = parseNode.ChildNodes[0].Token.Text.ToLowerInvariant().Equals("distinct");
            this.IsAll = parseNode.ChildNodes[0].Token.Text.ToLowerInvariant().Equals("all");
        }

        public bool IsDistinct { get; private set; }

        public bool IsAll { get; private set; }
    }
}
