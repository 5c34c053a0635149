/*
 * Builds the SELECT part from its children: an optional select type, an optional TOP value and the
 * column list, then narrows its span to the column text. SqlStatementNode reads TopNValue, and
 * SqlGrammarTokenizer reads SelectType and SelectedColumns, so those two are given non-null
 * defaults after the scan.
 */
namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// Represents a full select statement.
    /// </summary>
    public sealed class SelectNode : SqlNodeBase
    {
        private List<SelectItem> _selectedColumns;

        /// <summary>
        /// Initializes the SelectNode.
        /// </summary>
        /// <param name="context">The current context.</param>
        /// <param name="parseNode">The current node. This must match for the node type.</param>
        public override void Init(AstContext context, ParseTreeNode parseNode)
        {
            base.Init(context, parseNode);

            // Index of the first child after child 0 and any type or TOP children. For example,
            // children SELECT, DISTINCT, TOP 5 and the columns give 3, so the span starts at the
            // columns.
            int startPosition = 1;

            this._selectedColumns = new List<SelectItem>(parseNode.ChildNodes.Count - 1);

            foreach (var child in parseNode.ChildNodes)
            {
                if (child.AstNode != null)
                {
                    if (child.AstNode is SelectTypeNode)
                    {
                        this.SelectType = child.AstNode as SelectTypeNode;
                        startPosition++;
                    }
                    else if (child.AstNode is SelectItemList)
                    {
                        this.SelectedColumns = (child.AstNode as SelectItemList).ColumnList;
                    }
                    else if (child.AstNode is TopNOrLimitNode)
                    {
                        TopNOrLimitNode topNOrLimit = (TopNOrLimitNode)child.AstNode;
                        this.TopNValue = topNOrLimit.Value;
                        startPosition++;
                    }
                }
            }

            // A SelectTypeNode created without Init has both flags false, so a missing type reads
            // as not distinct.
            this.SelectType = this.SelectType ?? new SelectTypeNode();

            // Initialize SelectedColumns to empty collection instead of null if not already initializes.
            if (this.SelectedColumns == null)
            {
                this.SelectedColumns = new List<SelectItem>(0).AsReadOnly();
            }

            // The end comes from the whole node's span set by base.Init; only the start moves
            // forward.
            this.Span = new SourceSpan(parseNode.ChildNodes[startPosition].Span.Location, this.Span.EndPosition - (parseNode.ChildNodes[startPosition].Span.Location.Position));
        }

        public SelectTypeNode SelectType { get; private set; }

        public ReadOnlyCollection<SelectItem> SelectedColumns { get; private set; }

        public int? TopNValue { get; private set; }
    }
}
