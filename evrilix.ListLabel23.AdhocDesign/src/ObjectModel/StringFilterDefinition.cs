namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.ComponentModel;

    /// <summary>
    /// A filter for a string data field.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class StringFilterDefinition : AutoFilterDefinition
    {
    }
}
