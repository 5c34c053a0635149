/*
 * Builds the shared test fixtures. The first is a DataSet with one customer and two orders, linked
 * by the Customers2Orders relation. The second is session options whose data source wraps a fresh
 * copy of that DataSet. The third is a table project that reaches the orders through that relation
 * and totals Amount in a footer.
 */
using System.Data;
using evrilix.ListLabel23.AdhocDesign;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;
using evrilix.ListLabel23.AdhocDesign.SessionHandling;
using evrilix.ListLabel23.DataProviders;

namespace AdhocDesign
{
    /// <summary>
    /// Empty concrete subclass, so the options base can be instantiated with object initializers.
    /// </summary>
    internal class Options : AdhocDesignerSessionOptionsBase { }

    /// <summary>Data, options and projects shared by the ad-hoc tests.</summary>
    internal static class Adhoc
    {
        public static DataSet Data()
        {
            var ds = new DataSet();
            var c = ds.Tables.Add("Customers");
            c.Columns.Add("Id", typeof(int));
            c.Columns.Add("Name", typeof(string));
            var o = ds.Tables.Add("Orders");
            o.Columns.Add("CustomerId", typeof(int));
            o.Columns.Add("Item", typeof(string));
            o.Columns.Add("Amount", typeof(decimal));
            // No row supplies an Image value, so this column stays DBNull in both orders.
            o.Columns.Add("Image", typeof(byte[]));
            c.Rows.Add(1, "Miller");
            o.Rows.Add(1, "Scanner", 120m);
            o.Rows.Add(1, "Cable", 5m);
            // Links parent Id to child CustomerId. Table uses this relation name in its source
            // path.
            ds.Relations.Add("Customers2Orders", c.Columns["Id"], o.Columns["CustomerId"]);
            return ds;
        }

        /// <summary>
        /// Each call runs Data() again, so every session gets its own DataSet instance.
        /// </summary>
        public static Options Options(AdhocProjectType type = AdhocProjectType.SimpleTable, string owner = null) =>
            new Options { DesignerTitle = "Designer", DefaultProjectTitle = "Report", DefaultProjectType = type, Owner = owner, DataSource = new AdoDataProvider(Data()) };

        public static SimpleTableProject Table()
        {
            var p = new SimpleTableProject { Title = "Orders list" };
            // Walks from Customers into Orders through the relation named in parentheses. Customer
            // 1 yields the Scanner and Cable rows.
            p.TableDefinition.SourceTablePath = "Customers();Orders(Customers2Orders)";
            p.TableDefinition.DataLines.Add(new TableLine());
            p.TableDefinition.DataLines[0].ColumnDefinitions.Add(new DataColumnDefinitionText { TableName = "Orders", ColumnName = "Item", HeaderColumnName = "Item", Width = 50 });
            // The footer sums Amount over the data lines: 120 + 5 = 125.
            p.TableDefinition.DataLines[0].ColumnDefinitions.Add(new DataColumnDefinitionNumeric { TableName = "Orders", ColumnName = "Amount", HeaderColumnName = "Amount", Width = 50,
                TableFooterEnabled = true, TableFooter = new FooterColumnDefinition { Aggregate = AggregateFunctions.Sum } });
            return p;
        }
    }
}
