using System.Collections;

namespace evrilix.ListLabel23;


/// <summary>
///     Supports a simple iteraction over a <see cref="Field" />
/// </summary>
public class FieldEnumerator : ElementBaseEnumerator
{
    /// <summary>
    /// Walks the values of a FieldCollection.
    /// </summary>
    internal FieldEnumerator(ListLabel ll, IDictionary values)
        : base(ll, values)
    {
    }

    /// <summary>
    /// Builds a new Field on every read, so two reads at the same position return distinct objects.
    /// </summary>
    public override Element Current => new Field(m_LL, Name, Value);
}
