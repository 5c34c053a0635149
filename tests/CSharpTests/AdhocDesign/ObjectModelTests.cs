/*
 * Checks three behaviours of the ad hoc designer's object model. The identifiers a table project
 * uses survive a JSON round trip through the shared serializer. JSON that names a type outside the
 * model is rejected. The default design provider falls back to a usable design when the design
 * name is unknown. Each test builds its own objects, so the tests share no state.
 */
using System.Drawing;
using evrilix.ListLabel23.AdhocDesign.Converter;
using evrilix.ListLabel23.AdhocDesign.Designs;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;
using evrilix.ListLabel23.AdhocDesign.Utils;
using Newtonsoft.Json;
using Xunit;

namespace AdhocDesign
{
    public class ObjectModelTests
    {
        [Fact]
        public void UsedIdentifiersAreExtractedAndKeptThroughJson()
        {
            var project = Adhoc.Table();
            project.UsedIdentifiersFromLastSave = project.ExtractUsedIdentifiers();
            // Encoding and decoding happen in one expression, so the assertions see only what the
            // serializer writes and reads back, not the in-memory object.
            var used = AdhocObjectJsonSerializer.Instance.DecodeJson<AdhocProject>(AdhocObjectJsonSerializer.Instance.EncodeJson(project)).UsedIdentifiersFromLastSave;
            Assert.Equal(new[] { "Orders", "Customers" }, used.TableNames);
            Assert.Contains("Orders.Amount", used.Identifiers);
        }

        [Fact]
        public void JsonOfUnknownTypeIsRefused()
        {
            // The $type value names no model type, so decoding must throw rather than create an
            // instance of it.
            Assert.Throws<JsonSerializationException>(() => AdhocObjectJsonSerializer.Instance.DecodeJson<AdhocProject>("{\"$type\":\"Process\"}"));
        }

        [Fact]
        public void UnknownDesignFallsBackToTheTypesDesignSizedToThePaper()
        {
            var provider = DefaultAdhocDesignProvider.GetStaticInstance();
            Assert.Equal(new[] { DefaultTableDesign.INTERNAL_NAME }, provider.GetKnownDesigns(AdhocProject.PROJECTTYPE_SIMPLETABLE));
            // "legacy" is not a known design, so the provider must still hand back the type's
            // table design. Its render state sits 10000 inside the given size: CurrentY is 10000,
            // MaximumX is 210000 − 10000 = 200000 and MaximumY is 297000 − 10000 = 287000.
            var design = provider.CreateDesignInstance<ITableDesign>(AdhocProject.PROJECTTYPE_SIMPLETABLE, "legacy", new Size(210000, 297000));
            var state = new ProjectRendererState();
            design.InitializeRenderState(state);
            Assert.Equal((10000, 200000, 287000), (state.CurrentY, state.MaximumX, state.MaximumY));
        }
    }
}
