using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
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
            string id = import.ImportProjectFile(ll, file);

            var item = repository.GetAllItems().Single();
            Assert.Equal(id, item.InternalID);
            Assert.Equal("ll/project/lst", item.Type);
            Assert.Equal("bericht.lst", RepositoryItemDescriptor.LoadFromDescriptorString(item.Descriptor).GetUIName(0));
            ll.SetDataBinding(new System.Data.DataTable("Leer"), "Leer");
            ll.Export(new ExportConfiguration(LlExportTarget.Text, txt, id));
            Assert.Equal("Aus dem Repository", File.ReadLines(txt).First());
            Directory.Delete(dir, true);
        }
    }
}
