/*
 * Gathers the clause nodes found among a statement's children into typed properties and settles
 * one TOP or LIMIT value for the whole statement. GrammarTokenizedSqlQuery reads these properties
 * to cut each clause's text from the query.
 */
namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// The highest level in a Ast-Tree. Represents a whole Sql statement.
    /// </summary>
    public sealed class SqlStatementNode : SqlNodeBase
    {
        public override void Init(AstContext context, ParseTreeNode treeNode)
        {
            // Sets the statement span to the whole parse node before the children are sorted.
            base.Init(context, treeNode);

            // Children are scanned in order, and any child type not listed is ignored. A clause
            // type seen twice keeps the later node, and clauses not found stay null.
            for (int i = 0; i < treeNode.ChildNodes.Count; i++)
            {
                object childAstNode = treeNode.ChildNodes[i].AstNode;
                if (childAstNode is SelectNode)
                {
                    this.Select = childAstNode as SelectNode;
                    // A TOP inside the select sets the limit, and whichever limit-bearing child
                    // comes later in child order overwrites it. For example, TOP 5 in the select
                    // followed by a LIMIT 10 node gives 10.
                    if (this.Select.TopNValue.HasValue)
                    {
                        this.TopOrLimit = this.Select.TopNValue.Value;
                    }
                }
                else if (childAstNode is FromNode)
                {
                    this.From = childAstNode as FromNode;
                }
                else if (childAstNode is JoinNode)
                {
                    this.Join = childAstNode as JoinNode;
                }
                else if (childAstNode is WhereNode)
                {
                    this.Where = childAstNode as WhereNode;
                }
                else if (childAstNode is GroupByNode)
                {
                    this.GroupBy = childAstNode as GroupByNode;
                }
                else if (childAstNode is HavingNode)
                {
                    this.Having = childAstNode as HavingNode;
                }
                else if (childAstNode is OrderByNode)
                {
                    this.OrderBy = childAstNode as OrderByNode;
                }
                else if (childAstNode is UnionNode)
                {
                    this.Union = childAstNode as UnionNode;
                }
                else if (childAstNode is TopNOrLimitNode)
                {
                    TopNOrLimitNode topNOrLimit = (TopNOrLimitNode)childAstNode;
                    // A limit node without a parsed number leaves any earlier value in place.
                    if (topNOrLimit.Value.HasValue)
                    {
                        this.TopOrLimit = topNOrLimit.Value;
                    }
                }
            }
        }

        public SelectNode Select { get; private set; }

        public FromNode From { get; private set; }

        public JoinNode Join { get; private set; }

        public WhereNode Where { get; private set; }

        public GroupByNode GroupBy { get; private set; }

        public HavingNode Having { get; private set; }

        public OrderByNode OrderBy { get; private set; }

        public UnionNode Union { get; private set; }

        public int? TopOrLimit { get; private set; }
    }
}
