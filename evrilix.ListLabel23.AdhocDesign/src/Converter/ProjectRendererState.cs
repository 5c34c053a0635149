/*
 * Tracks a layout cursor (CurrentX, CurrentY) and its right and bottom limits, which a design
 * initializes.
 */
namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using System.Collections.Generic;
    using System.ComponentModel;
    using evrilix.ListLabel23.Dom;

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class ProjectRendererState
    {
        public ProjectRendererState()
        {
            RenderedItems = new Dictionary<RenderItems, ObjectBase>();
        }

        public int CurrentX { get; set; }

        public int CurrentY { get; set; }

        public int MaximumX { get; set; }

        public int MaximumY { get; set; }

        /// <summary>
        /// Maps each rendered item kind to its DOM object, so each kind holds at most one entry.
        /// </summary>
        internal Dictionary<RenderItems, ObjectBase> RenderedItems { get; private set; }
    }
}
