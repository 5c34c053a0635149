/*
 * Gives access to the table-of-contents, index and reverse-side sections of a report. Each getter
 * builds a fresh wrapper around the named child object and turns a missing property into null.
 */
using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Collection of sections for a report.</summary>
    public class PropertyReportSections: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyReportSections(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Section for printing the table of contents.</summary>
        public PropertyReportSection TableOfContents
        {
            get
            {
                // If the item has no such property, LL_UnknownProperty_Exception is caught and
                // null is returned, so callers must check for null before use.
                try
                {
                    return new PropertyReportSection(GetObject("TableOfContents", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>Section for printing the index.</summary>
        public PropertyReportSection Index
        {
            get
            {
                try
                {
                    return new PropertyReportSection(GetObject("Index", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>Section for specifying control of reverse side.</summary>
        public PropertyReportSectionReverseSide ReverseSide
        {
            get
            {
                try
                {
                    // Uses the derived wrapper so the duplex, simplex and issue-condition settings
                    // are reachable; exceptions of other types are not caught and still propagate.
                    return new PropertyReportSectionReverseSide(GetObject("ReverseSide", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }
    }
}
