/*
 * Chart design registered under a fixed internal name; its font styling adds nothing to
 * DefaultDesignBase, so charts get the base face and header settings.
 */
using System.ComponentModel;
using evrilix.ListLabel23.AdhocDesign.Converter;
using evrilix.ListLabel23.Dom;

namespace evrilix.ListLabel23.AdhocDesign.Designs
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class DefaultChartDesign : DefaultDesignBase, IChartDesign
    {
        public const string INTERNAL_NAME = "SimpleChartDesign.evrilix";

        public override string InternalName => INTERNAL_NAME;

        public override void ApplyFontStyle(StyleTypes type, PropertyFont font)
        {
            base.ApplyFontStyle(type, font);
        }
    }
}
