/*
 * Collection of fields that are defined on the core only for names LlPrintIsFieldUsed accepts.
 * Clear restarts field definition on the core before it clears the base values.
 */
namespace evrilix.ListLabel23;

/// <summary>
/// A collection of <see cref="Field" />
/// </summary>
public class FieldCollection : ElementBaseCollection
{
    public FieldCollection(ListLabel ll)
        : base(ll)
    {
    }

    public override ElementBaseEnumerator GetEnumerator()
    {
        return new FieldEnumerator(m_LL, m_Values);
    }

    public override void Clear()
    {
        m_LL.Core.LlDefineFieldStart();
        base.Clear();
    }

    protected override void DefineElement(string name, string value)
    {
        // A value given without a type is defined as Text.
        DefineElement(name, value, LlFieldType.Text);
    }

    protected override void DefineElement(string name, string value, LlFieldType fieldType)
    {
        // For a rejected name nothing happens: no identifier is set up and no value is sent to the
        // core.
        if (m_LL.Core.LlPrintIsFieldUsed(name))
        {
            m_LL.Dictionary.Identifiers.SetupComplexIdentifier(name);
            m_LL.Core.LlDefineFieldExt(name, value, fieldType);
        }
    }

    protected override void DefineElement(string name, nint value, LlFieldType fieldType)
    {
        if (m_LL.Core.LlPrintIsFieldUsed(name))
        {
            m_LL.Dictionary.Identifiers.SetupComplexIdentifier(name);
            m_LL.Core.LlDefineFieldExtHandle(name, value, fieldType);
        }
    }
}
