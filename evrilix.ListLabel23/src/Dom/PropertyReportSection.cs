using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining a report section.</summary>
    /// <remarks>Report sections allow you to create separate preface, intro, table of contents and index documents with individual paper, letterhead and background settings. See the topics on <see href="002_print/en/klgeddatinihead.htm">Report control</see> for detailed information.</remarks>
    public class PropertyReportSection: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyReportSection(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary><para>Name of the LL file (*.ll, *.llx) containing the <see href="glossary/en/gloseite.htm">page specification</see> for the report section.</para>
        /// <para>Setting <see cref="FileName"/> to an empty string (<c>Nothing</c> in VB.NET) or an invalid file has the effect that the report section is not used.</para></summary>
        public String FileName
        {
            get
            {
                // The value is passed through as a string exactly as stored; no check is made that
                // the named file exists.
                return GetProperty("FileName");
            }
            set
            {
                // An empty or invalid file name is accepted here, and the section is then not
                // used.
                SetProperty("FileName", value);
            }
        }

        /// <summary>Condition for using the report section.</summary>
        public String Condition
        {
            get
            {
                // The condition is kept as formula text and is not evaluated by this wrapper.
                return GetProperty("Condition");
            }
            set
            {
                SetProperty("Condition", value);
            }
        }
    }
}
