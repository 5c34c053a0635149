/*
 * Shared font defaults for designs: every style gets one fixed face name, and table headers get
 * size 28 in bold unless a derived design overrides them afterwards.
 */
namespace evrilix.ListLabel23.AdhocDesign.Designs
{
    using System.ComponentModel;
    using evrilix.ListLabel23.Dom;

#pragma warning disable SA1600 // Elements should be documented
#pragma warning disable SA1649 // File name should match first type name

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public abstract class DefaultDesignBase : IAdhocDesign
    {
        public abstract string InternalName { get; }

        public virtual void ApplyFontStyle(StyleTypes type, PropertyFont font)
        {
            // The face name is stored with its surrounding double quotes.
            font.FaceName = @"""Segoe UI""";
            if (type == StyleTypes.TableHeader)
            {
                font.Size = "28";
                font.Bold = "True";
            }
        }
    }
}
