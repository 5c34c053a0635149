/*
 * Field element whose IsUsed asks the core about this field's name.
 */
namespace evrilix.ListLabel23;

public class Field : Element
{
    internal Field(ListLabel ll, string name, object value) : base(ll, name, value)
    { }


    public override bool IsUsed()
    {
        return m_LL.Core.LlPrintIsFieldUsed(m_Name);
    }
}
