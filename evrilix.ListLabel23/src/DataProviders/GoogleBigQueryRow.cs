/*
 * Holds one BigQuery result row as a table name plus a read-only view of its columns. Rows support
 * no relations, so both the parent-row and child-table lookups throw.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace evrilix.ListLabel23.DataProviders
{
    internal class GoogleBigQueryRow : ITableRow
    {
        public string TableName { get; private set; }

        public ReadOnlyCollection<ITableColumn> Columns { get; private set; }

        public bool SupportsGetParentRow => false;

        public ITableRow GetParentRow(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        public ITable GetChildTable(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        public GoogleBigQueryRow(string tableName, List<ITableColumn> columns)
        {
            TableName = tableName;
            // AsReadOnly wraps the caller's list without copying it, so later changes to that list
            // show through.
            Columns = columns.AsReadOnly();
        }
    }
}
