/*
 * Tests designer sessions end to end. File-based and repository-based sessions create a project,
 * save it and return it after reopening. The data schema exposes tables, a relation and lazily
 * loaded columns, and the memory-cache session manager enforces the owner and the expiry. Save
 * mirrors a web save: it decodes the session's JSON project, changes the title, merges the JSON
 * into a classic project text with ProjectMergeUtil and passes the result to SaveProject. Sessions
 * are disposed before being reopened on the same file or item, so the second session sees only
 * what the first one persisted.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Principal;
using System.Threading;
using evrilix.ListLabel23.AdhocDesign;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;
using evrilix.ListLabel23.AdhocDesign.SessionHandling;
using evrilix.ListLabel23.AdhocDesign.Utils;
using evrilix.ListLabel23.Repository;
using Xunit;

namespace AdhocDesign
{
    using MemoryRepository = global::ListLabel.MemoryRepository;

    public class SessionTests
    {
        /// <summary>Changes the title of the session's project and saves it merged into a classic project, as the web designer does.</summary>
        private static void Save(IAdhocDesignerSession session, string title, string classic = "<ReportEngineProject Type=\"Project\" />")
        {
            var project = AdhocObjectJsonSerializer.Instance.DecodeJson<AdhocProject>(session.GetProject());
            project.Title = title;
            // The classic text must already be in the writer when the merge call receives the same
            // writer; the saved text is whatever the writer holds afterwards.
            var writer = new StringWriter();
            writer.Write(classic);
            ProjectMergeUtil.ExtendClassicProjectWithAdhocProject(writer, session.ProjectType, AdhocObjectJsonSerializer.Instance.EncodeJson(project));
            // SaveProjectContext gets the decoded project object alongside the merged text.
            session.SaveProject(writer.ToString(), new SaveProjectContext(project));
        }

        private static AdhocProject Load(IAdhocDesignerSession session) => AdhocObjectJsonSerializer.Instance.DecodeJson<AdhocProject>(session.GetProject());

        [Fact]
        public void FileBasedSessionSavesAndReloadsProject()
        {
            // A new GUID file name in the temp folder means the session starts without an existing
            // project.
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".lst");
            using (var session = new AdhocDesignerSessionFileBased(file, Adhoc.Options(AdhocProjectType.SimpleChart)))
            {
                // A new file opened with SimpleChart options yields a chart project with the
                // default title "Report".
                Assert.Equal("Report", Assert.IsType<SimpleChartProject>(Load(session)).Title);
                Save(session, "Charts -- 2024");
            }
            // Reopened with default options, the session still reports SimpleChart, so the project
            // type comes from the saved file rather than from the options.
            using (var session = new AdhocDesignerSessionFileBased(file, Adhoc.Options()))
            {
                Assert.Equal("SimpleChart", session.ProjectType);
                Assert.Equal("Charts -- 2024", Assert.IsType<SimpleChartProject>(Load(session)).Title);
            }
            File.Delete(file);
        }

        [Fact]
        public void FileBasedSessionSavesShorterProjectOverLongerOne()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".lst");
            using (var session = new AdhocDesignerSessionFileBased(file, Adhoc.Options()))
            {
                // The first save writes a classic part padded with 20000 spaces and the second a
                // short one. Reloading must find the second title, so a shorter save has to
                // replace the longer file's content completely.
                Save(session, "Old layout", "<ReportEngineProject Type=\"Project\">" + new string(' ', 20000) + "</ReportEngineProject>");
                Save(session, "Stock");
            }
            using (var session = new AdhocDesignerSessionFileBased(file, Adhoc.Options()))
                Assert.Equal("Stock", Load(session).Title);
            File.Delete(file);
        }

        [Fact]
        public void RepositoryBasedSessionCreatesSavesAndReloadsItem()
        {
            var repository = new MemoryRepository();
            string id;
            // A null item id makes the session create a new repository item; its id is kept for
            // reopening.
            using (var session = new AdhocDesignerSessionRepositoryBased(null, repository, Adhoc.Options()))
            {
                id = session.RepositoryItemId;
                Assert.IsType<SimpleTableProject>(Load(session));
                Save(session, "Stock");
            }
            // The saved title must also appear in the repository item's descriptor, as returned by
            // GetUIName(0).
            Assert.Equal("Stock", RepositoryItemDescriptor.LoadFromDescriptorString(repository.GetItem(id).Descriptor).GetUIName(0));
            // Reopened with SimpleChart options, the existing item still loads as a table project:
            // the stored project wins over the options.
            using (var session = new AdhocDesignerSessionRepositoryBased(id, repository, Adhoc.Options(AdhocProjectType.SimpleChart)))
                Assert.Equal("Stock", Assert.IsType<SimpleTableProject>(Load(session)).Title);
        }

        [Fact]
        public void DataSchemaListsRelatedTablesAndLoadsColumnsLazily()
        {
            using var session = new AdhocDesignerSessionFileBased(Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".lst"), Adhoc.Options());
            var schema = session.GetDataSchema();
            // The tables come back as Customers then Orders. Orders, at index 1, is not yet a
            // DbTableInfoWithColumns, so listing the tables does not load their columns.
            Assert.Equal(new[] { "Customers", "Orders" }, schema.Tables.Select(t => t.TableName));
            Assert.False(schema.Tables[1] is DbTableInfoWithColumns);
            var relation = schema.Relations.Single();
            Assert.Equal(("Customers2Orders", "Customers", "Id", "Orders", "CustomerId"), (relation.RelationName, relation.ParentTable, relation.ParentColumn, relation.ChildTable, relation.ChildColumn));
            // Looking up "orders" in lower case still finds Orders, so table lookup here ignores
            // case; this call is what loads the columns.
            var orders = schema.GetTableWithColumns("orders");
            Assert.Equal(new[] { "CustomerId", "Item", "Amount" }, orders.Columns.Select(c => c.Name));
            // GetColumnInfo takes a Table.Column path.
            Assert.Equal(DbColumnTypes.Number, schema.GetColumnInfo("Orders.Amount", true).Type);
            // With ascending set to false the descriptor comes back as the quoted text 'Amount
            // DESC'.
            Assert.Equal("'Amount DESC'", schema.TryFindSortDescriptor("Orders", "Amount", false));
        }

        [Fact]
        public void SessionManagerChecksOwnerAndDisposesExpiredSession()
        {
            var manager = new MemoryCacheBasedDesignerSessionManager();
            var owner = new GenericPrincipal(new GenericIdentity("anna"), null);
            var session = new AdhocDesignerSessionFileBased(Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".lst"), Adhoc.Options(owner: "anna"));
            manager.RegisterSession(session);
            Assert.Same(session, manager.GetSession(session.SessionId, owner));
            // A principal with another name is refused. Assert.Throws requires exactly
            // System.Exception, not a subclass.
            Assert.Throws<Exception>(() => manager.GetSession(session.SessionId, new GenericPrincipal(new GenericIdentity("bob"), null)));
            manager.SetSessionExpiration(session.SessionId, owner, TimeSpan.FromMilliseconds(50));
            // Expiry is set to 50 ms and the test then waits 300 ms for the cache to evict the
            // session. Afterwards the lookup gives null and the session is disposed, so reading
            // Options throws ObjectDisposedException.
            Thread.Sleep(300);
            Assert.Null(manager.GetSession(session.SessionId, owner));
            Assert.Throws<ObjectDisposedException>(() => session.Options);
        }
    }
}
