/*
 * Collects the tables and identifiers that project objects reference: TableNames can only be
 * enumerated, while Identifiers is an editable collection.
 */
using System.Collections.Generic;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    public interface IUsedIdentifierList
    {
        IEnumerable<string> TableNames { get; }
        ICollection<string> Identifiers { get; }

        void DefineUsedTable(string tableName);
        void DefineUsedIdentifier(string tableAndColumnName);
        void DefineUsedIdentifier(string tableName, string columnName);
    }
}
