using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Wrapper for data source for diagram control.</summary>
    /// <remarks>For a description of the individual parameters, see the help for the <see href="005_preview/en/elem_defsource.htm">element Source</see>.</remarks>
    public class PropertySource: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertySource(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary><para>Data source type.</para>
        /// <para><c>SourceType.Manual</c>: Limit to certain values from specific <see cref="ManualItems"/>.</para>
        /// <para><c>SourceType.Field</c>: Limit to values from the source field specified in <see cref="Field"/>.</para>
        /// <para><c>SourceType.Formula</c>: Limit to values from the formula specified in <see cref="DisplayFormula"/>.</para></summary>
        /// <remarks>See also <see cref="Field"/>, <see cref="Filter"/>, <see cref="Filter"/>.</remarks>
        public LlDomSourceType SourceType
        {
            get
            {
                // Convert.ToInt32 throws FormatException if the stored string is not an integer;
                // the enum cast itself does not check the range.
                return (LlDomSourceType)Convert.ToInt32(GetProperty("SourceType"));
            }
            set
            {
                // The enum is stored as its decimal integer text, for example a value of 2 is
                // written as "2".
                SetProperty("SourceType", Convert.ToInt32(value).ToString());
            }
        }

        /// <summary>Type of the contents of the data source.</summary>
        /// <remarks>See also <see cref="Field"/>, <see cref="Filter"/>, <see cref="Filter"/>.</remarks>
        public LlDomSourceContentsType ContentsType
        {
            get
            {
                // Same integer-string round trip as SourceType, with the same FormatException on
                // non-numeric text.
                return (LlDomSourceContentsType)Convert.ToInt32(GetProperty("ContentsType"));
            }
            set
            {
                // Stored as the decimal text of the enum's integer value.
                SetProperty("ContentsType", Convert.ToInt32(value).ToString());
            }
        }

        /// <summary>Formula, which can be entered if <see cref="SourceType"/> is <c>SourceType.Formula</c>.</summary>
        /// <remarks>See also <see cref="Field"/>, <see cref="Filter"/>, <see cref="Filter"/>.</remarks>
        public string DisplayFormula
        {
            get
            {
                // Formula text is passed through unchanged; it applies when SourceType is Formula.
                return GetProperty("DisplayFormula");
            }
            set
            {
                SetProperty("DisplayFormula", value);
            }
        }

        /// <summary>Name of the source field, used if <see cref="SourceType"/> is <c>SourceType.Field</c>.</summary>
        /// <remarks>See also <see cref="Field"/>, <see cref="Filter"/>, <see cref="Filter"/>.</remarks>
        public string Field
        {
            get
            {
                // Field name used when SourceType is Field; it is stored as given.
                return GetProperty("Field");
            }
            set
            {
                SetProperty("Field", value);
            }
        }

        /// <summary>For more information, see <see cref="SourceType"/>.</summary>
        /// <remarks>See also <see cref="Field"/>, <see cref="Filter"/>, <see cref="Filter"/>.</remarks>
        public string Filter
        {
            get
            {
                // Filter formula text, stored unchanged.
                return GetProperty("Filter");
            }
            set
            {
                SetProperty("Filter", value);
            }
        }

        /// <summary>Values used with a source type of <c>SourceType.Manual</c>. In the underlying property, the values are separated by tab characters.</summary>
        public SeparatedStringCollection ManualItems
        {
            get
            {
                // Each get builds a new collection from the current property value, so two reads
                // do not share state, and every edit writes straight to "ManualItems".
                return new SeparatedStringCollection(this, "ManualItems");
            }
        }

        /// <summary>Copies the properties of a source instance, including the manual items.</summary>
        /// <param name="source">Source instance.</param>
        public override void CopyFrom(DomItem source)
        {
            // Throws NullReferenceException if source is not a PropertySource, because the 'as'
            // cast then returns null.
            ManualItems.CopyFrom((source as PropertySource).ManualItems);
            // Manual items are copied first, and the base copy runs afterwards.
            base.CopyFrom(source);
        }

        /// <summary>Default output formatter for the element.</summary>
        /// <remarks>If the method <c>SetType</c> is called for this output formatter, a new formatter with a type derived from the base type (for example, <see cref="PropertyOutputFormatterCurrency"/> for <see cref="PropertyOutputFormatterNumeric"/> or type <see cref="PropertyOutputFormatterUserDefined"/> for any kind of output formatter) is converted to the desired new type. Only methods and properties supported by both types remain unchanged. All other property values are initialized to their respective default values.</remarks>
        /// <seealso cref="PropertyOutputFormatterBase.SetType"/>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get
            {
                // SafeFormatterCast may return a formatter of a derived type; callers should test
                // its runtime type rather than assume the base type.
                return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter", true)));
            }
        }

        /// <summary>Identifier of the sort order for <c>SourceType.Field</c>.</summary>
        /// <remarks>See also <see cref="Field"/>, <see cref="Filter"/>, <see cref="Filter"/>.</remarks>
        public string SortOrderId
        {
            get
            {
                // The underlying property name uses "ID" in capitals while the C# member uses
                // "Id".
                return GetProperty("SortOrderID");
            }
            set
            {
                SetProperty("SortOrderID", value);
            }
        }

        /// <summary>Identifier of the data table containing the source field.</summary>
        public string TableId
        {
            get
            {
                // As with SortOrderId, the stored property name is "TableID".
                return GetProperty("TableID");
            }
            set
            {
                SetProperty("TableID", value);
            }
        }
    }
}
