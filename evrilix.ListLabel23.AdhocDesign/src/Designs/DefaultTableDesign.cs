/*
 * Table design that sets fonts per style, fixes page date and page number positions, and lays out
 * the page from a fixed margin inside the page size passed at construction.
 */
namespace evrilix.ListLabel23.AdhocDesign.Designs
{
    using System.ComponentModel;
    using System.Drawing;
    using evrilix.ListLabel23.AdhocDesign.Converter;
    using evrilix.ListLabel23.AdhocDesign.ObjectModel;
    using evrilix.ListLabel23.Dom;

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class DefaultTableDesign : DefaultDesignBase, ITableDesign
    {
        public const string INTERNAL_NAME = "SimpleTableLayout.evrilix";

        private readonly Size _pageSize;

        public DefaultTableDesign(Size pageSize)
        {
            _pageSize = pageSize;
        }

        public override string InternalName => INTERNAL_NAME;

        public override void ApplyFontStyle(StyleTypes type, PropertyFont font)
        {
            base.ApplyFontStyle(type, font);
            switch (type)
            {
                case StyleTypes.TableHeader:
                    // Overrides the base header values, so table headers end at size 16, not 28.
                    font.Size = "16";
                    font.Bold = "True";
                    break;

                case StyleTypes.TableGroupHeader:
                    font.Size = "12";
                    font.Bold = "False";
                    break;

                case StyleTypes.TableFooter:
                    font.Italic = "True";
                    break;
            }
        }

        public PageObjectPosition GetDefaultPageDatePosition() => PageObjectPosition.TopRight;

        public PageObjectPosition GetDefaultPageNumberPosition() => PageObjectPosition.BottomCenter;

        public Rectangle GetTitlePosition(ProjectRendererState state)
        {
            // Spans from the cursor to the right limit with a fixed height of 20000; after
            // InitializeRenderState that is x 10000 and width MaximumX minus 10000.
            return new Rectangle(state.CurrentX, state.CurrentY, state.MaximumX - state.CurrentX, 20 * 1000);
        }

        public void InitializeRenderState(ProjectRendererState state)
        {
            // Applies a 10000 margin on every side: for a page width of 210000, CurrentX is 10000
            // and MaximumX is 200000.
            state.CurrentX = 10 * 1000;
            state.CurrentY = state.CurrentX;
            state.MaximumX = _pageSize.Width - state.CurrentX;
            state.MaximumY = _pageSize.Height - state.CurrentY;
        }
    }
}
