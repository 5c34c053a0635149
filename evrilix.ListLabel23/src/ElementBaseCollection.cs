// Base of FieldCollection and the variable/chart-field collections: keeps the values and hands each to the engine.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Globalization;
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23;

/// <summary>
/// An element pairs a name with the value stored for it; IsUsed is left to subclasses to ask the
/// engine.
/// </summary>
public abstract class Element
{
    internal readonly ListLabel m_LL;
    internal readonly string m_Name;

    internal Element(ListLabel ll, string name, object value) { m_LL = ll; m_Name = name; Value = value; }

    public object Value { get; }
    public abstract bool IsUsed();
}

/// <summary>
/// Wraps the dictionary's enumerator and exposes the current key and value to subclasses, which
/// build a new Element for each Current read.
/// </summary>
public abstract class ElementBaseEnumerator : IEnumerator
{
    internal readonly ListLabel m_LL;
    private readonly IDictionaryEnumerator m_Enumerator;

    internal ElementBaseEnumerator(ListLabel ll, IDictionary values) { m_LL = ll; m_Enumerator = values.GetEnumerator(); }

    protected string Name => (string)m_Enumerator.Key;
    protected object Value => m_Enumerator.Value;
    public abstract Element Current { get; }
    object IEnumerator.Current => Current;
    /// <summary>
    /// Changing the collection while an enumeration is running makes the underlying Hashtable
    /// enumerator throw on the next MoveNext.
    /// </summary>
    public bool MoveNext() => m_Enumerator.MoveNext();
    public void Reset() => m_Enumerator.Reset();
}

public abstract class ElementBaseCollection : IEnumerable
{
    internal readonly ListLabel m_LL;
    /// <summary>
    /// Keys are compared ignoring case, so "Order.Id" and "order.id" share one slot, and a later
    /// Add overwrites the earlier value; a null name throws.
    /// </summary>
    internal readonly IDictionary m_Values = new Hashtable(StringComparer.OrdinalIgnoreCase);

    protected ElementBaseCollection(ListLabel ll) { m_LL = ll; }

    public abstract ElementBaseEnumerator GetEnumerator();
    IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

    /// <summary>
    /// Only the local values are cleared here; the subclasses also reset the engine's definitions
    /// before calling this.
    /// </summary>
    public virtual void Clear() { m_Values.Clear(); }

    protected abstract void DefineElement(string name, string value);
    protected abstract void DefineElement(string name, string value, LlFieldType fieldType);
    protected abstract void DefineElement(string name, nint value, LlFieldType fieldType);

    public void Add(string name, object value)
    {
        // The raw value is kept, and the engine gets its string form and derived type; for
        // example, Add("Total", 12.5) defines "12.5" as Numeric.
        m_Values[name] = value;
        DefineElement(name, ToContents(value), FieldTypeOf(value));
    }

    public void AddFromInterface(ITableRow row, string prefix, AutoDefineElementHandler handler)
    {
        foreach (ITableColumn column in row.Columns)
        {
            // A dot joins prefix and column name unless the prefix already ends with a colon:
            // "Orders" gives "Orders.Id", "Orders:" gives "Orders:Id", and an empty prefix gives
            // ".Id".
            var e = new AutoDefineElementEventArgs(prefix + (prefix.EndsWith(":") ? "" : ".") + column.ColumnName, ToContents(column.Content), column.FieldType, column.DataType?.Name);
            // The handler may change the name, contents or field type, or set Suppress to skip the
            // column; a null handler leaves the defaults.
            handler?.Invoke(m_LL, e);
            if (e.Suppress)
                continue;
            // The raw column content is stored under the possibly renamed name, while the engine
            // gets the handler's contents.
            m_Values[e.Name] = column.Content;
            DefineElement(e.Name, e.Contents, e.FieldType);
        }
    }

    /// <summary>
    /// DateTime must be matched before IFormattable because DateTime also implements it; the
    /// invariant culture keeps 1234.5 as "1234.5" in every locale.
    /// </summary>
    internal static string ToContents(object value) => value switch
    {
        null or DBNull => string.Empty,
        DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture),
        IFormattable f => f.ToString(null, CultureInfo.InvariantCulture),
        _ => value.ToString()
    };

    /// <summary>
    /// Null and any type not listed, such as string or uint, fall through to Text.
    /// </summary>
    internal static LlFieldType FieldTypeOf(object value) => value switch
    {
        bool => LlFieldType.Boolean,
        DateTime => LlFieldType.Date,
        byte or short or int or long or float or double or decimal => LlFieldType.Numeric,
        _ => LlFieldType.Text
    };
}

public class VariableCollection : ElementBaseCollection
{
    internal VariableCollection(ListLabel ll) : base(ll) { }
    public override ElementBaseEnumerator GetEnumerator() => new VariableEnumerator(m_LL, m_Values);
    /// <summary>
    /// The engine's variable list is reset first, then the local values.
    /// </summary>
    public override void Clear() { m_LL.Core.LlDefineVariableStart(); base.Clear(); }
    protected override void DefineElement(string name, string value) => DefineElement(name, value, LlFieldType.Text);
    protected override void DefineElement(string name, string value, LlFieldType fieldType) => m_LL.Core.LlDefineVariableExt(name, value, fieldType);
    protected override void DefineElement(string name, nint value, LlFieldType fieldType) => m_LL.Core.LlDefineVariableExtHandle(name, value, fieldType);
}

public class VariableEnumerator : ElementBaseEnumerator
{
    internal VariableEnumerator(ListLabel ll, IDictionary values) : base(ll, values) { }
    public override Element Current => new Variable(m_LL, Name, Value);
}

public class Variable : Element
{
    internal Variable(ListLabel ll, string name, object value) : base(ll, name, value) { }
    public override bool IsUsed() => m_LL.Core.LlPrintIsVariableUsed(m_Name);
}

public class ChartFieldCollection : ElementBaseCollection
{
    internal ChartFieldCollection(ListLabel ll) : base(ll) { }
    public override ElementBaseEnumerator GetEnumerator() => new FieldEnumerator(m_LL, m_Values);
    public override void Clear() { m_LL.Core.LlDefineChartFieldStart(); base.Clear(); }
    protected override void DefineElement(string name, string value) => DefineElement(name, value, LlFieldType.Text);
    protected override void DefineElement(string name, string value, LlFieldType fieldType) => m_LL.Core.LlDefineChartFieldExt(name, value, fieldType);
    /// <summary>
    /// Unlike variables, a handle value is defined as its decimal text through the string call.
    /// </summary>
    protected override void DefineElement(string name, nint value, LlFieldType fieldType) => m_LL.Core.LlDefineChartFieldExt(name, value.ToString(), fieldType);
}
