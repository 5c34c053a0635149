using System;
using System.Diagnostics;
using System.Reflection;

#pragma warning disable 1591

// ReSharper disable once CheckNamespace
namespace evrilix.cRM.COM
{
    /// <summary>
    /// Class that represents Links
    /// </summary>
    public class Links : IDisposable
    {
        /// <summary>
        /// The host's link collection, reached by member name at run time.
        /// </summary>
        private readonly object links;
        private Finalizer finalizer;

        /// <summary>
        /// Creates a new instance of Links
        /// </summary>
        /// <param name="Attendees"></param>
        public Links(object Attendees)
        {
            links = Attendees;

            finalizer = new Finalizer(links);
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating Links!");
        }

        /// <summary>
        /// Deconstructor
        /// </summary>
        ~Links()
        {
            Dispose();
        }

        /// <summary>
        /// Frees referenced COM object that represents Links with the next GC collect
        /// </summary>
        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Links!");
            finalizer?.Dispose();
        }

        /// <summary>
        /// Checks if Link is valid and returns value accordingly
        /// </summary>
        /// <returns></returns>        
        public bool IsNull()
        {
            return links == null;
        }

        /// <summary>
        /// Parsed from text into a long; a null reply throws.
        /// </summary>
        public long Count => Convert.ToInt64(links.GetType().InvokeMember("Count", BindingFlags.GetProperty, null, links, null).ToString());

        public bool Add(Link link)
        {
            // The raw host object inside the Link is passed, not the wrapper, which is why that
            // field is internal; a null link throws before the host is called.
            return Convert.ToBoolean(links.GetType().InvokeMember("Add", BindingFlags.InvokeMethod, null, links, new object[] { link.link }).ToString());
        }

        public Link Item(long index)
        {
            // The index is passed as a long, and its range is checked only by the host.
            var link = links.GetType().InvokeMember("Item", BindingFlags.InvokeMethod, null, links, new object[] { index });
            if (link != null)
                return new Link(link);
            return null;
        }

        public Link NewLink()
        {
            // Builds a new wrapper each time; the link can be filled in and then passed to Add.
            var newLink = links.GetType().InvokeMember("NewLink", BindingFlags.InvokeMethod, null, links, null);
            if (newLink != null)
                return new Link(newLink);
            return null;
        }

        public bool Remove(long index)
        {
            // The reply goes through text to a bool; a non-boolean reply throws.
            return Convert.ToBoolean(links.GetType().InvokeMember("Remove", BindingFlags.InvokeMethod, null, links, new object[] { index }).ToString());
        }
    }
}
