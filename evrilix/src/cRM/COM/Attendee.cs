using System;
using System.Diagnostics;
using System.Reflection;

#pragma warning disable 1591

// ReSharper disable once CheckNamespace
namespace evrilix.cRM.COM
{
    /// <summary>
    /// Class that represents a Attendee
    /// </summary>
    public class Attendee : IDisposable
    {
        /// <summary>
        /// The host's attendee object; the constructor parameter is kept here under its own name.
        /// </summary>
        private readonly object attendee;
        private Finalizer finalizer;

        /// <summary>
        /// Creates a new instance of Attendee
        /// </summary>
        /// <param name="Attendees"></param>
        public Attendee(object Attendees)
        {
            attendee = Attendees;

            // Handed on for release, just as in the other wrappers.
            finalizer = new Finalizer(attendee);
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating Attendee!");
        }

        /// <summary>
        /// Deconstructor
        /// </summary>
        ~Attendee()
        {
            Dispose();
        }

        /// <summary>
        /// Frees referenced COM object that represents Attendee with the next GC collect
        /// </summary>
        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Attendee!");
            finalizer?.Dispose();
        }

        /// <summary>
        /// Checks if Attendee is valid and returns value accordingly
        /// </summary>
        /// <returns></returns>        
        public bool IsNull()
        {
            return attendee == null;
        }

        /// <summary>
        /// The value is turned into text with ToString, so a null name from the host throws.
        /// </summary>
        public string Name => attendee.GetType().InvokeMember("Name", BindingFlags.GetProperty, null, attendee, null).ToString();

        /// <summary>
        /// The numeric kind, read through text into a long; its values are defined by the host.
        /// </summary>
        public long Type => Convert.ToInt64(attendee.GetType().InvokeMember("Type", BindingFlags.GetProperty, null, attendee, null).ToString());
    }
}
