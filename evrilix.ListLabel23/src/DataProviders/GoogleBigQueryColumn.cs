/*
 * Wraps one BigQuery result cell as a table column. It keeps the column name, stores the cell as
 * text or null, and maps the schema's type name to a .NET type and a field type.
 * GoogleBigQueryTable.GetRows builds one of these for each cell of each row.
 */
using System;

namespace evrilix.ListLabel23.DataProviders
{
    internal class GoogleBigQueryColumn : ITableColumn
    {
        public string ColumnName { get; private set; }
        public Type DataType { get; private set; }
        public object Content { get; private set; }
        public LlFieldType FieldType { get; private set; }

        public GoogleBigQueryColumn(string columnName, string dataType, object content)
        {
            ColumnName = columnName;
            // A null cell keeps a null content; otherwise ToString is called on the content.
            Content = content == null ? null : content.ToString();
            // Type names match case-insensitively, so "integer" gives Int32 with Numeric.
            // TIMESTAMP reports DateTime while the content stays a string. Any name not listed
            // falls to Object with Unknown.
            switch (dataType.ToUpperInvariant())
            {
                case "STRING":
                    DataType = typeof(String);
                    FieldType = LlFieldType.Text;
                    break;
                case "INTEGER":
                    DataType = typeof(Int32);
                    FieldType = LlFieldType.Numeric;
                    break;
                case "FLOAT":
                    DataType = typeof(Single);
                    FieldType = LlFieldType.Numeric;
                    break;
                case "BOOLEAN":
                    DataType = typeof(Boolean);
                    FieldType = LlFieldType.Boolean;
                    break;
                case "TIMESTAMP":
                    DataType = typeof(DateTime);
                    FieldType = LlFieldType.Unknown;
                    break;
                default:
                    DataType = typeof(Object);
                    FieldType = LlFieldType.Unknown;
                    break;
            }
        }
    }
}
