namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.Collections.Generic;
    using System.ComponentModel;

    /// <summary>
    /// A serializable mapping of original names to display names.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SerializableStringMapping : Dictionary<string, string>
    {
    }
}
