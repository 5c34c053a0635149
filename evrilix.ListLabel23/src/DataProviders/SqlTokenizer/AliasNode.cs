/*
 * Resolves the alias name from one of three alias grammar shapes and stores the ColumnRef built
 * for that name, which SelectItem then reads through Alias.
 */
namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using System;
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// Represents a column alias.
    /// </summary>
    public sealed class AliasNode : SqlNodeBase
    {
        public ColumnRef Alias { get; private set; }

        public override void Init(AstContext context, ParseTreeNode parseNode)
        {

            if (parseNode.Term.Name == "asAlias")
            {
                // In asAlias the name sits in the second child, and the first child is skipped.
                this.Alias = (ColumnRef)parseNode.ChildNodes[1].AstNode;
            }
            else if (parseNode.Term.Name == "aliasPrefix")
            {
                this.Alias = (ColumnRef)parseNode.ChildNodes[0].AstNode;
            }
            else if (parseNode.Term.Name == "optAsAlias")
            {
                // optAsAlias holds either the name alone or two children with the name second; any
                // other child count leaves Alias null.
                if (parseNode.ChildNodes.Count == 1)
                {
                    this.Alias = (ColumnRef)parseNode.ChildNodes[0].AstNode;
                }
                else if (parseNode.ChildNodes.Count == 2)
                {
                    this.Alias = (ColumnRef)parseNode.ChildNodes[1].AstNode;
                }
            }
            else
            {
                throw new NotImplementedException("Unknown alias type: " + parseNode.Term.Name);
            }
        }
    }
}
