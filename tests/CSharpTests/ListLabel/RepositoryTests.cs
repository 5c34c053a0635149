/*
 * Checks that the report engine treats a project stored in an in-memory repository like a project
 * file. One test imports a layout file and prints it by its repository ID. The other creates a
 * repository project, designs it, and reads the saved layout back from the repository. In both
 * tests the same MemoryRepository goes to the ListLabel instance and to RepositoryImportUtil, so
 * items the import creates are visible to export and design.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Xunit;

namespace ListLabel
{
    using evrilix.ListLabel23;
    using evrilix.ListLabel23.Repository;

    public class RepositoryTests
    {
        [Fact]
        public void ImportedProjectIsListedAndPrintedFromRepository()
        {
            string dir = Path.Combine(Path.GetTempPath(), "llrepo_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "bericht.lst"), txt = Path.Combine(dir, "out.txt");
            File.WriteAllLines(file, new[] { "# ReportEngine layout", "Type=2", "Title=Aus dem Repository" });
            var repository = new MemoryRepository();
            using var ll = new evrilix.ListLabel23.ListLabel { FileRepository = repository };
            using var import = new RepositoryImportUtil(repository);
            // ImportProjectFile returns the repository ID of the new item. The export below passes
            // that ID where a project file name would otherwise go.
            string id = import.ImportProjectFile(ll, file);

            var item = repository.GetAllItems().Single();
            Assert.Equal(id, item.InternalID);
            Assert.Equal("ll/project/lst", item.Type);
            Assert.Equal("bericht.lst", RepositoryItemDescriptor.LoadFromDescriptorString(item.Descriptor).GetUIName(0));
            // An empty DataTable gives the export a data source. The project's title is still
            // expected as the first line of the text output.
            ll.SetDataBinding(new System.Data.DataTable("Leer"), "Leer");
            ll.Export(new ExportConfiguration(LlExportTarget.Text, txt, id));
            Assert.Equal("Aus dem Repository", File.ReadLines(txt).First());
            Directory.Delete(dir, true);
        }

        [Fact]
        public void DesignOfRepositoryItemIsWrittenBackToRepository()
        {
            var repository = new MemoryRepository();
            using var ll = new evrilix.ListLabel23.ListLabel { FileRepository = repository, AutoShowSelectFile = false };
            using var import = new RepositoryImportUtil(repository);
            string id = import.CreateNewProject(LlProject.List, "Bericht");
            ll.SetDataBinding(new System.Data.DataTable("Leer"), "Leer");
            // Design blocks in a modal designer. This WinForms timer checks for the open form
            // every 200 ms, fills its single TextBox and clicks its accept button, which lets
            // Design return.
            using var timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                var form = Application.OpenForms["ReportEngineDesigner"];
                if (form == null) return;
                timer.Stop();
                form.Controls.OfType<TextBox>().Single().Text = "Im Repository entworfen";
                ((Button)form.AcceptButton).PerformClick();
            };
            timer.Start();
            ll.Design(LlProject.List, id);
            // Items maps an ID to a tuple whose second element holds the stored bytes, read here
            // as UTF-8 layout text.
            Assert.Contains("Title=Im Repository entworfen", Encoding.UTF8.GetString(repository.Items[id].Item2));
            Assert.Equal("Bericht", RepositoryItemDescriptor.LoadFromDescriptorString(repository.GetItem(id).Descriptor).GetUIName(0));
        }
    }
}
