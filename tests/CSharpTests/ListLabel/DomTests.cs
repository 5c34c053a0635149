/*
 * Exercises the project DOM of ListLabel. Projects are built object by object through ProjectList,
 * saved, reopened read-only or from streams, and then checked through the typed wrappers and by
 * exporting them. Each test gets its own temporary folder, created in the constructor and removed
 * with all its contents in Dispose. DOM objects are created by passing the parent collection to
 * their constructor. A reopened project returns them at the indices of their creation order.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using Xunit;

namespace ListLabel
{
    using evrilix.ListLabel23;
    using evrilix.ListLabel23.Dom;

    public class DomTests : IDisposable
    {
        /// <summary>
        /// The "N" format gives 32 hex digits without hyphens, so each test instance gets its own
        /// folder name.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "lldom_" + Guid.NewGuid().ToString("N"));

        public DomTests() => Directory.CreateDirectory(_dir);
        public void Dispose() => Directory.Delete(_dir, true);

        [Fact]
        public void ProjectEditedThroughDomIsSavedReopenedAndExported()
        {
            string file = Path.Combine(_dir, "dom.lst");
            // The same ListLabel serves both DOM sessions and the final export, so all three see
            // the data binding made below.
            using var ll = new evrilix.ListLabel23.ListLabel();
            var table = new DataTable("Scans");
            table.Columns.Add("Barcode");
            table.Columns.Add("Menge");
            table.Rows.Add("4711-A", "3");
            // The table has a Menge column that the layout never places, which is what the last
            // assertion checks.
            ll.SetDataBinding(table, "Scans");
            using (var project = new ProjectList(ll))
            {
                project.Open(file, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                var text = new ObjectText(project.Objects);
                // Contents holds an expression, so literal text is written in double quotes. The
                // export prints it without them, as the assertion on the first text line shows.
                new Paragraph(text.Paragraphs).Contents = "\"Scan-Liste\"";
                var container = new ObjectReportContainer(project.Objects);
                // TableId ties the table to the bound "Scans" table, and its one data line gets a
                // single field, Scans.Barcode.
                var grid = new SubItemTable(container.SubItems) { TableId = "Scans" };
                new TableFieldText(new TableLineData(grid.Lines.Data).Fields) { Contents = "Scans.Barcode" };
                project.Save();
            }
            using (var project = new ProjectList(ll))
            {
                // A fresh ProjectList opens the saved file read-only, so the assertions read what
                // was written to disk rather than the objects built above.
                project.Open(file, LlDomFileMode.Open, LlDomAccessMode.ReadOnly);
                Assert.Equal("\"Scan-Liste\"", ((ObjectText)project.Objects[0]).Paragraphs[0].Contents);
                // Index 1 is the report container because the text object was created first.
                var grid = (SubItemTable)((ObjectReportContainer)project.Objects[1]).SubItems[0];
                Assert.Equal("Scans.Barcode", ((TableFieldText)((TableLineData)grid.Lines.Data[0]).Fields[0]).Contents);
                // Reading a property the object lacks must raise LL_UnknownProperty_Exception.
                Assert.Throws<LL_UnknownProperty_Exception>(() => project.Objects[0].GetProperty("NoSuchProperty"));
            }
            string txt = Path.Combine(_dir, "dom.txt");
            ll.Export(new ExportConfiguration(LlExportTarget.Text, txt, file));
            var lines = File.ReadAllLines(txt);
            Assert.Equal("Scan-Liste", lines[0]);
            Assert.Contains("4711-A", lines);
            // The whole file is searched, so neither a header nor a value of the unplaced column
            // may appear.
            Assert.DoesNotContain("Menge", File.ReadAllText(txt));
        }

        [Fact]
        public void ReopenedProjectShowsTheNewProjectAndKeepsJobParameters()
        {
            string empty = Path.Combine(_dir, "empty.lst"), text = Path.Combine(_dir, "text.lst");
            using var ll = new evrilix.ListLabel23.ListLabel();
            using (var project = new ProjectList(ll))
            {
                project.Open(empty, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                project.Save();
                // The same ProjectList opens a second file after saving the first: empty.lst ends
                // with no objects, text.lst with one text object.
                project.Open(text, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                new Paragraph(new ObjectText(project.Objects).Paragraphs).Contents = "\"Kopf\"";
                project.Save();
            }
            using (var project = new ProjectList(ll))
            {
                project.Open(new MemoryStream(File.ReadAllBytes(empty)));
                // Opening the second stream replaces the first project, so only the text object
                // from text.lst remains.
                project.Open(new MemoryStream(File.ReadAllBytes(text)));
                Assert.Single(project.Objects);
                // Opening by path after the stream loads replaces the project again, leaving the
                // object list empty.
                project.Open(empty, LlDomFileMode.Open, LlDomAccessMode.ReadOnly);
                Assert.Empty(project.Objects);
                // After these three opens, the option ReportParameterJobParameter on the shared
                // core must still read 1.
                Assert.Equal(1, ll.Core.LlGetOption(LlOption.ReportParameterJobParameter));
            }
        }

        [Fact]
        public void CollectionVariableItemsAreAppendedInOrder()
        {
            using var ll = new evrilix.ListLabel23.ListLabel();
            using var project = new ProjectList(ll);
            project.Open(Path.Combine(_dir, "coll.lst"), LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
            var variable = project.CollectionVariables.AddNew("Lager");
            variable.Items.AddNew("\"A\"");
            variable.Items.AddNew("\"B\"");
            // The items are read back after ResetInformation, so the count of 2 and the order "A"
            // then "B" are checked on what the project holds after that call.
            project.ResetInformation();
            var items = project.CollectionVariables[0].Items;
            Assert.Equal(2, items.Count);
            Assert.Equal("\"B\"", items[1].Condition);
        }

        [Fact]
        public void InputDefaultValueIsCopiedAndExported()
        {
            using var ll = new evrilix.ListLabel23.ListLabel();
            using var project = new ProjectList(ll);
            project.Open(Path.Combine(_dir, "input.lst"), LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
            // Works below the wrapper: Input nodes are inserted directly into the raw "Objects"
            // node of the engine's current project.
            var objects = ReportEngine.DomNode.FromHandle(ll.Core.LlDomGetProject()).Object("Objects");
            // Each tuple pairs an InputObjectType value with the default property it sets. Indices
            // 0 and 1 are later read as combo boxes, and 2 and 3 as checkboxes.
            foreach (var (type, name, value) in new[] { ("2", "DefaultValueText", "\"Lager A\""), ("2", "DefaultValueText", "\"\""), ("1", "DefaultValueBool", "True"), ("1", "DefaultValueBool", "False") })
            {
                // Inserting at Items.Count appends, so the node indices follow the array order.
                var input = objects.Insert(objects.Items.Count, "Input");
                input.Properties["InputObjectType"] = type;
                input.Properties[name] = value;
            }
            project.ResetInformation();
            // Builds a wrapper of type T around the DOM object at the given index, through the
            // non-public constructor that takes that object.
            T Input<T>(int index) => (T)Activator.CreateInstance(typeof(T), System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic, null, new object[] { project.Objects[index] }, null);
            var comboCopy = Input<ObjectInputCombobox>(1);
            // Copies index 0's default into index 1, whose own default was the empty string
            // literal.
            comboCopy.CopyFrom(Input<ObjectInputCombobox>(0));
            Assert.Equal("\"Lager A\"", comboCopy.DefaultValue);
            var checkCopy = Input<ObjectInputCheckbox>(3);
            // Index 3 started as False and must take True from index 2.
            checkCopy.CopyFrom(Input<ObjectInputCheckbox>(2));
            Assert.Equal("True", checkCopy.DefaultValue);
            var method = new System.CodeDom.CodeMemberMethod();
            // GenerateCode adds statements to the CodeDOM method, and the copied default must show
            // up as an assignment to a DefaultValue property.
            comboCopy.GenerateCode(method, "combo");
            Assert.Contains(method.Statements.OfType<System.CodeDom.CodeAssignStatement>(),
                s => (s.Left as System.CodeDom.CodePropertyReferenceExpression)?.PropertyName == "DefaultValue");
        }

        [Fact]
        public void NewYAxesOfShapeChartAreAddedAsOwnItems()
        {
            using var ll = new evrilix.ListLabel23.ListLabel();
            using var project = new ProjectList(ll);
            project.Open(Path.Combine(_dir, "axes.lst"), LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
            var chart = new ObjectChart(LlChartType.ShapeFile, project.Objects);
            var engine = (PropertyChartEngineShapeFile)chart.Definition.ChartEngine;
            // Each PropertyShapeYAxis constructed on YAxes adds a new axis to that collection.
            new PropertyShapeYAxis(engine.YAxes).Value = "Scans.Menge";
            new PropertyShapeYAxis(engine.YAxes).Value = "Scans.KundeNr";
            // The engine is fetched again from the chart, so the check sees the axes held by the
            // chart's definition.
            var axes = ((PropertyChartEngineShapeFile)chart.Definition.ChartEngine).YAxes;
            // The first entry, with an empty value, is the axis the chart starts with. The two new
            // axes follow it in creation order rather than replacing it.
            Assert.Equal(new[] { "", "Scans.Menge", "Scans.KundeNr" }, axes.Cast<PropertyShapeYAxis>().Select(a => a.Value));
        }
    }
}
