
namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining a report section for printing to a reverse side.</summary>
    /// <remarks>For an introduction on user-defined report sections, see the topics on <see href="002_print/en/klgeddatinihead.htm">Report control</see>.</remarks>
    public class PropertyReportSectionReverseSide: PropertyReportSection
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyReportSectionReverseSide(DomItem item)
            : base(item)
        {
        }

        /// <summary>Controls the mode of working with the reverse side if duplex printing is used.</summary>
        /// <remarks>In duplex printing mode, a new report section is started by default on the reverse side if the section <see cref="PropertyReportSectionReverseSide"/> is used. This setting can be changed with this parameter.</remarks>
        public string DuplexReverseSideMode
        {
            get
            {
                // The mode is passed through as a raw string, so the caller must supply a value
                // the underlying object accepts.
                return GetProperty("DuplexReverseSideMode");
            }
            set
            {
                SetProperty("DuplexReverseSideMode", value);
            }
        }

        /// <summary>Condition for producing the reverse side.</summary>
        /// <para>If the formula results in <c>TRUE</c>, a new page is produced with the <c>ReverseSide</c> specification. If the formula yields <c>FALSE</c>, the regular printable area of the report is used with no reverse side.</para>
        /// <remarks>This formula is evaluated once at the start of every new report section for the body section.</remarks>
        public string IssueCondition
        {
            get
            {
                // The formula text is stored unchanged and is evaluated once at the start of each
                // report section for the body.
                return GetProperty("IssueCondition");
            }
            set
            {
                SetProperty("IssueCondition", value);
            }
        }

        /// <summary>Controls the mode of working with the reverse side if simplex printing is used.</summary>
        /// <remarks>In simplex printing mode, a new report section is started by default on a new page if the section <see cref="PropertyReportSectionReverseSide"/> is used. This setting can be changed with this property.</remarks>
        public string SimplexReverseSideMode
        {
            get
            {
                // Raw string pass-through, the simplex counterpart of DuplexReverseSideMode.
                return GetProperty("SimplexReverseSideMode");
            }
            set
            {
                SetProperty("SimplexReverseSideMode", value);
            }
        }
    }
}
