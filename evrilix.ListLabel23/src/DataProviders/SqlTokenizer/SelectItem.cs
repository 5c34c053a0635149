namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// Represents a single column in the ColumnList.
    /// </summary>
    public sealed class SelectItem : SqlNodeBase
    {
        public SqlNodeBase ColumnDefinition { get; private set; }

        public ColumnRef Alias { get; private set; }
        
        public override void Init(AstContext context, ParseTreeNode parseNode)
        {
            base.Init(context, parseNode);
            
            // A fresh SqlNodeBase is used so the column definition gets its own span; it stays
            // empty when the item has a single child.
            this.ColumnDefinition = new SqlNodeBase();

            // Only the column name and column alias can exist without further column definition.
            if (parseNode.ChildNodes.Count >= 2)
            {
                var childNodes = parseNode.ChildNodes;

                // Check if we deal with a aliasPrefix here. In this case we need to reverse the column definition and the alias.
                if (childNodes[0].Term.Name == "aliasPrefix")
                {
                    this.Alias = (ColumnRef)childNodes[0].ChildNodes[0].AstNode;
                    this.ColumnDefinition.Init(context, childNodes[1]);
                }
                else
                {
                    this.ColumnDefinition.Init(context, childNodes[0]);
                    // Throws when the second child has no AliasNode, since the as-cast gives null.
                    this.Alias = (childNodes[1].AstNode as AliasNode).Alias;
                } 
            }
        }
    }
}
