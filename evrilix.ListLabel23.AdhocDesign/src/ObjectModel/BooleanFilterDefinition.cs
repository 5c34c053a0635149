namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.ComponentModel;

    /// <summary>
    /// A filter for a boolean data field.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class BooleanFilterDefinition : AutoFilterDefinition
    {
    }
}
