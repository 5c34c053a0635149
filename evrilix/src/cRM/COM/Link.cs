using System;
using System.Diagnostics;
using System.Reflection;

#pragma warning disable 1591

// ReSharper disable once CheckNamespace
namespace evrilix.cRM.COM
{
    /// <summary>
    /// Class that represents a Link
    /// </summary>
    public class Link : IDisposable
    {
        /// <summary>
        /// Internal so that Links.Add can hand the raw host object back to the host.
        /// </summary>
        internal readonly object link;
        private Finalizer finalizer;

        /// <summary>
        /// Creates a new instance of Link
        /// </summary>
        /// <param name="Attendees"></param>
        public Link(object Attendees)
        {
            link = Attendees;

            // Handed on for release, just as in the other wrappers.
            finalizer = new Finalizer(link);
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating Link!");
        }

        /// <summary>
        /// Deconstructor
        /// </summary>
        ~Link()
        {
            Dispose();
        }

        /// <summary>
        /// Frees referenced COM object that represents Link with the next GC collect
        /// </summary>
        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Link!");
            finalizer?.Dispose();
        }

        /// <summary>
        /// Checks if Link is valid and returns value accordingly
        /// </summary>
        /// <returns></returns>        
        public bool IsNull()
        {
            return link == null;
        }

        public string DisplayText => link.GetType().InvokeMember("DisplayText", BindingFlags.GetProperty, null, link, null).ToString();

        /// <summary>
        /// The value of the linked record's key field, read as text; the field's name is in
        /// PrimaryKeyFldName.
        /// </summary>
        public string PrimaryKeyFldContent => link.GetType().InvokeMember("PrimaryKeyFldContent", BindingFlags.GetProperty, null, link, null).ToString();

        public string PrimaryKeyFldName => link.GetType().InvokeMember("PrimaryKeyFldName", BindingFlags.GetProperty, null, link, null).ToString();

        public string Project => link.GetType().InvokeMember("Project", BindingFlags.GetProperty, null, link, null).ToString();

        public string ViewName => link.GetType().InvokeMember("ViewName", BindingFlags.GetProperty, null, link, null).ToString();

        public string ViewFamily => link.GetType().InvokeMember("ViewFamily", BindingFlags.GetProperty, null, link, null).ToString();

        public string GetLinkAsString()
        {
            // Returns the link in its text form, which SetLinkFromString can read back in.
            return link.GetType().InvokeMember("GetLinkAsString", BindingFlags.InvokeMethod, null, link, null).ToString();
        }

        public void SetLinkFromString(string link)
        {
            // The parameter hides the field of the same name, so this.link is needed to reach the
            // host object.
            this.link.GetType().InvokeMember("SetLinkFromString", BindingFlags.InvokeMethod, null, this.link, new object[] {link});
        }
    }
}
