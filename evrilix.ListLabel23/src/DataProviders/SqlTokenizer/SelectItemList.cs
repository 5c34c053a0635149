/*
 * Collects the SelectItem nodes among a column list's children, in child order, and exposes them
 * read-only.
 */
namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using Irony.Ast;
    using Irony.Parsing;

    /// <summary>
    /// Represents a List of Columns in the select part of the Sql statement.
    /// </summary>
    public sealed class SelectItemList : SqlNodeBase
    {
        private List<SelectItem> _columnList;

        public ReadOnlyCollection<SelectItem> ColumnList
        {
            // Each read wraps the same list anew; before Init runs the list is still null, so this
            // getter throws.
            get { return this._columnList.AsReadOnly(); }
        }

        public override void Init(AstContext context, ParseTreeNode parseNode)
        {
            base.Init(context, parseNode);

            // The child count is only an upper bound, because children whose AstNode is not a
            // SelectItem are skipped, so the list may be shorter or empty.
            this._columnList = new List<SelectItem>(parseNode.ChildNodes.Count);

            foreach (var child in parseNode.ChildNodes)
            {
                var node = child.AstNode as SelectItem;
                if (node != null)
                {
                    this._columnList.Add(node);
                }
            }
        }
    }
}
