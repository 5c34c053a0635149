/*
 * Tests DbCommandSetDataProvider over a temporary SQLite file. The constructor fills it with two
 * related tables, customers and scans; Dispose clears the connection pools and then deletes the
 * file. Provider registers one SELECT * command per table, each on its own connection, and relates
 * the tables through the customer number. The tests cover a text export, child tables with sort
 * and filter, advanced-filter translation to parameterized SQL, and how the provider handles WHERE
 * clauses and casts in its commands. One test runs against a PostgreSQL database instead.
 */
using System;
using System.IO;
using System.Linq;
using evrilix.ListLabel23;
using evrilix.ListLabel23.DataProviders;
using Microsoft.Data.Sqlite;
using Xunit;

namespace ListLabel
{
    public class DbProviderTests : IDisposable
    {
        /// <summary>
        /// A GUID file name gives each test instance its own database.
        /// </summary>
        private readonly string _db = Path.Combine(Path.GetTempPath(), "lldb_" + Guid.NewGuid().ToString("N") + ".db");

        public DbProviderTests()
        {
            using var connection = new SqliteConnection("Data Source=" + _db);
            connection.Open();
            using var command = connection.CreateCommand();
            // Customer 1 owns scans 4711-A (quantity 3) and 0816-C (quantity 1); customer 2 owns
            // 0815-B (quantity 5).
            command.CommandText = "CREATE TABLE Kunden(Nr INTEGER, Name TEXT); CREATE TABLE Scans(Barcode TEXT, KundeNr INTEGER, Menge INTEGER);"
                + "INSERT INTO Kunden VALUES (1,'Muster GmbH'),(2,'Beispiel AG');"
                + "INSERT INTO Scans VALUES ('4711-A',1,3),('0815-B',2,5),('0816-C',1,1);";
            command.ExecuteNonQuery();
        }

        public void Dispose()
        {
            // Pooled SQLite connections can keep the file open after their objects are closed, so
            // the pools are cleared before File.Delete.
            SqliteConnection.ClearAllPools();
            File.Delete(_db);
        }

        /// <summary>Both tables as commands on their own connections, related by Kunden.Nr = Scans.KundeNr.</summary>
        private DbCommandSetDataProvider Provider()
        {
            var provider = new DbCommandSetDataProvider();
            foreach (string table in new[] { "Kunden", "Scans" })
            {
                var command = new SqliteConnection("Data Source=" + _db).CreateCommand();
                command.CommandText = "SELECT * FROM " + table;
                provider.AddCommand(command, table);
            }
            provider.AddRelation("Kunden2Scans", "Kunden", "Scans", "Nr", "KundeNr");
            return provider;
        }

        /// <summary>Translates field = text as the engine's advanced filter does, applies it and returns the translated expression.</summary>
        private static string ApplyEqualFilter(IAdvancedFiltering table, string field, string text)
        {
            // name and index are passed by ref. The Text call starts from index 1, and the
            // equality call gets the field part and that index, which yields the placeholder
            // @LLAdvancedFilterKeyVal1. The value itself goes to ApplyAdvancedFilter separately as
            // the parameter value.
            object name = string.Empty, index = 1;
            object fieldPart = table.TranslateFilterSyntax(LlExpressionPart.Field, ref name, 1, new object[] { field, null, null, null });
            object value = table.TranslateFilterSyntax(LlExpressionPart.Text, ref index, 1, new object[] { text, null, null, null });
            object equal = table.TranslateFilterSyntax(LlExpressionPart.RelationEqual, ref name, 2, new object[] { fieldPart, index, null, null });
            table.ApplyAdvancedFilter((string)equal, new[] { value });
            return (string)equal;
        }

        [Fact]
        public void ExportPrintsScansWithTheirCustomerThroughTheRelation()
        {
            string txt = _db + ".txt";
            // A text layout printing table Scans, with the barcode and the customer name looked up
            // through Scans.KundeNr = Kunden.Nr.
            File.WriteAllLines(txt + ".lst", new[] { "# ReportEngine layout", "Table=Scans", "Columns=Scans.Barcode;Scans.KundeNr@Kunden.Nr:Name" });
            using (var ll = new evrilix.ListLabel23.ListLabel { DataSource = Provider(), DataMember = "Scans" })
                ll.Export(new ExportConfiguration(LlExportTarget.Text, txt, txt + ".lst"));
            // Collapses runs of spaces, so padded columns compare as single-space text.
            var lines = File.ReadAllLines(txt).Select(l => string.Join(" ", l.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))).ToArray();
            Assert.Contains("0815-B Beispiel AG", lines);
            Assert.Contains("0816-C Muster GmbH", lines);
            File.Delete(txt);
            File.Delete(txt + ".lst");
        }

        [Fact]
        public void ChildTableOfRowIsSortedAndDrilldownFilteredInSql()
        {
            var provider = Provider();
            // The first customer row is customer 1, whose child scans are 4711-A and 0816-C.
            // Sorting by Barcode descending puts 4711-A first, and the filter Menge=1 then leaves
            // only 0816-C.
            ITableRow muster = provider.GetTable("Kunden").Rows.First();
            ITable scans = muster.GetChildTable(provider.GetRelation("Kunden2Scans"));
            scans.ApplySort("Barcode DESC");
            Assert.Equal(new object[] { "4711-A", "0816-C" }, scans.Rows.Select(r => r.Columns[0].Content).ToArray());
            scans.ApplyFilter("Menge=1");
            Assert.Equal(1, scans.Count);
            Assert.Equal("0816-C", scans.Rows.Single().Columns[0].Content);
        }

        [Fact]
        public void AdvancedFilterIsTranslatedToSqlWithParameters()
        {
            var scans = (IAdvancedFiltering)Provider().GetTable("Scans");
            Assert.Equal("(\"Barcode\" = @LLAdvancedFilterKeyVal1)", ApplyEqualFilter(scans, "Scans.Barcode", "0815-B"));
            // Only 0815-B matches. Column 1 is KundeNr, which comes back as 2L because SQLite
            // returns integers as Int64.
            Assert.Equal(new object[] { 2L }, ((ITable)scans).Rows.Select(r => r.Columns[1].Content).ToArray());
        }

        [Fact]
        public void SortKeepsWholeWhereOfQueryLeftToRegexTokenizer()
        {
            var command = new SqliteConnection("Data Source=" + _db).CreateCommand();
            // The WHERE contains GLOB and a literal that includes the letters of LIMIT. The sort
            // must keep the whole condition, so only barcodes starting with 0 return, with 0816-C
            // before 0815-B.
            command.CommandText = "SELECT * FROM Scans WHERE Barcode GLOB '0*' AND Barcode <> 'Unlimited'";
            var provider = new DbCommandSetDataProvider();
            provider.AddCommand(command, "Scans");
            ITable scans = provider.GetTable("Scans");
            scans.ApplySort("Barcode DESC");
            Assert.Equal(new object[] { "0816-C", "0815-B" }, scans.Rows.Select(r => r.Columns[0].Content).ToArray());
        }

        [Fact]
        public void AdvancedFilterOnSelectStarRunsOnPostgreSql()
        {
            var provider = new DbCommandSetDataProvider();
            var command = new Npgsql.NpgsqlConnection("Host=127.0.0.1;Database=dc013;Username=dc013;Password=dc013pass").CreateCommand();
            // A SELECT * over a catalog view; the translated filter must still find schema_name
            // and return the single pg_catalog row.
            command.CommandText = "SELECT * FROM information_schema.schemata";
            provider.AddCommand(command, "ns");
            var ns = (IAdvancedFiltering)provider.GetTable("ns");
            ApplyEqualFilter(ns, "ns.schema_name", "pg_catalog");
            Assert.Equal("pg_catalog", ((ITable)ns).Rows.Single().Columns.First(c => c.ColumnName == "schema_name").Content);
        }

        [Fact]
        public void CastsInSelectLeaveTheAliasesForTheRelation()
        {
            var provider = Provider();
            var command = new SqliteConnection("Data Source=" + _db).CreateCommand();
            // The SELECT has column aliases and CASTs with nested AS, and the relation joins on
            // the alias Kunde. Of customer 1's scans, only 0816-C passes GLOB '0*'.
            command.CommandText = "SELECT Barcode, KundeNr AS Kunde, CAST(Menge AS INTEGER) AS Anzahl, CAST(Menge * 2 AS INTEGER) AS Doppelt FROM Scans WHERE Barcode GLOB '0*'";
            provider.AddCommand(command, "Gezaehlt");
            provider.AddRelation("Kunden2Gezaehlt", "Kunden", "Gezaehlt", "Nr", "Kunde");
            ITable gezaehlt = provider.GetTable("Kunden").Rows.First().GetChildTable(provider.GetRelation("Kunden2Gezaehlt"));
            Assert.Equal(new object[] { "0816-C" }, gezaehlt.Rows.Select(r => r.Columns[0].Content).ToArray());
        }
    }
}
