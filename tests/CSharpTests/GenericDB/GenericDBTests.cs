/*
 * Tests the GenericDB connection class against a PostgreSQL database. Params loads the configured
 * connections, takes the PostgreSQL entry and points it at the local server with a given password.
 * Each test writes or reads rows in the scans table. Every instance uses a random article key, so
 * rows left by other tests or runs don't match its queries.
 */
using System;
using System.Data;
using GenericDB;
using Xunit;

namespace GenericDBTests
{
    // Against PostgreSQL from .ci/setup-013.sh, through the connection "PostgreSQL" of App.config.
    public class GenericDBTests
    {
        private readonly DBConnection db = new DBConnection();
        /// <summary>
        /// Twelve hex digits: the GUID's "N" format has no dashes.
        /// </summary>
        private readonly string art = Guid.NewGuid().ToString("N").Substring(0, 12);

        private ConParams Params(string password = "dc013pass")
        {
            db.getConnections();
            ConParams cp = db.getParamObject("PostgreSQL");
            cp.ServerAdress = "127.0.0.1";
            cp.UseServerAdress = true;
            cp.ServerPort = "5432";
            cp.UserPassword = password;
            return cp;
        }

        private bool Write()
        {
            var dt = new DataTable();
            dt.Columns.Add("artikel");
            dt.Columns.Add("menge");
            // The quantity value contains an apostrophe, so the read-back checks that such text is
            // stored intact.
            dt.Rows.Add(art, "O'Neil");
            ConParams cp = Params();
            return db.writeData("scans", ref dt, ref cp);
        }

        [Fact]
        public void TestConnection_TrueWithRightPasswordElseFalseWithMessage()
        {
            ConParams cp = Params();
            Assert.True(db.testConnection(ref cp));
            cp = Params("wrong");
            Assert.False(db.testConnection(ref cp));
            // A wrong password makes testConnection return false and leaves a message mentioning
            // the password in getErrorMessage.
            Assert.Contains("password", db.getErrorMessage);
        }

        [Fact]
        public void WriteData_InsertsRowsAsParameters()
        {
            Assert.True(Write(), db.getErrorMessage);
            using (var con = new Npgsql.NpgsqlConnection("Host=127.0.0.1;Database=dc013;Username=dc013;Password=dc013pass"))
            {
                con.Open();
                var cmd = new Npgsql.NpgsqlCommand("SELECT menge FROM scans WHERE artikel = @a", con);
                cmd.Parameters.AddWithValue("a", art);
                // The row is read back with its own parameterized Npgsql query, independent of
                // GenericDB.
                Assert.Equal("O'Neil", cmd.ExecuteScalar());
            }
        }

        [Fact]
        public void WriteData_WithoutParametersInsertsMissingNumberAsNull()
        {
            var dt = new DataTable();
            dt.Columns.Add("artikel");
            dt.Columns.Add("menge", typeof(int));
            dt.Rows.Add(art, DBNull.Value);
            ConParams cp = Params();
            // Without parameters the values go into the SQL text, quoted with SQLDelmiter. The
            // DBNull in the int column must arrive as NULL.
            cp.CanParameters = false;
            cp.SQLDelmiter = "'";
            Assert.True(db.writeData("scans", ref dt, ref cp), db.getErrorMessage);
            Assert.Equal(DBNull.Value, ((DataRow)Assert.Single(db.readData("scans", ref cp, "artikel", art, "menge").Rows))["menge"]);
        }

        [Fact]
        public void ReadData_ReturnsFieldsOfMatchingRowsElseNull()
        {
            Assert.True(Write(), db.getErrorMessage);
            ConParams cp = Params();
            // readData takes the table, the key column, the key value and the fields to return;
            // here it returns the rows matching this instance's article.
            DataTable dt = db.readData("scans", ref cp, "artikel", art, "artikel, menge");
            Assert.Equal("O'Neil", ((DataRow)Assert.Single(dt.Rows))["menge"]);
            // When no row matches, readData returns null rather than an empty table.
            Assert.Null(db.readData("scans", ref cp, "artikel", "none", "menge"));
        }
    }
}
