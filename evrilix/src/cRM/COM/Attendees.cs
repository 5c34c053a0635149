/*
 * Wraps a late-bound attendee collection from the CRM's COM interface, as returned by
 * Appointment.Attendees. It follows the same lifetime pattern as the other wrappers: a Finalizer
 * over the raw object, registration in ObjectRefList.Instance, and Dispose reached directly or
 * from the destructor. Add and both lookups wrap each returned element in a new Attendee, or
 * return null when the COM call yields null. Count and the two removals parse the text of the COM
 * result.
 */
using System;
using System.Diagnostics;
using System.Reflection;

#pragma warning disable 1591

// ReSharper disable once CheckNamespace
namespace evrilix.cRM.COM
{
    /// <summary>
    /// Class that represents Attendees
    /// </summary>
    public class Attendees : IDisposable
    {
        /// <summary>
        /// Raw collection object. Every member dispatches on it by name.
        /// </summary>
        private readonly object attendees;
        private Finalizer finalizer;

        /// <summary>
        /// Creates a new instance of Attendees
        /// </summary>
        /// <param name="Attendees"></param>
        public Attendees(object Attendees)
        {
            // The parameter differs from the field only in case. The field receives the reference
            // that the Finalizer below also gets.
            attendees = Attendees;

            finalizer = new Finalizer(attendees);
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating Attendees!");
        }

        /// <summary>
        /// Deconstructor
        /// </summary>
        ~Attendees()
        {
            Dispose();
        }

        /// <summary>
        /// Frees referenced COM object that represents Attendees with the next GC collect
        /// </summary>
        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Attendees!");
            finalizer?.Dispose();
        }

        /// <summary>
        /// Checks if Attendee is valid and returns value accordingly
        /// </summary>
        /// <returns></returns>        
        public bool IsNull()
        {
            return attendees == null;
        }

        /// <summary>
        /// The count text is parsed with Convert.ToInt64, so "3" gives 3, and a null result throws
        /// before parsing.
        /// </summary>
        public long Count => Convert.ToInt64(attendees.GetType().InvokeMember("Count", BindingFlags.GetProperty, null, attendees, null).ToString());

        public Attendee Add()
        {
            // Add is called with no arguments, and a non-null result is wrapped in a new,
            // separately registered Attendee.
            var attendee = attendees.GetType().InvokeMember("Add", BindingFlags.InvokeMethod, null, attendees, null);
            if (attendee != null)
                return new Attendee(attendee);
            return null;
        }

        public Attendee Item(long index)
        {
            // The index is boxed as Int64 and passed as is. Its base and range are checked by the
            // COM collection, not here.
            var attendee = attendees.GetType().InvokeMember("Item", BindingFlags.InvokeMethod, null, attendees, new object[] { index });
            if (attendee != null)
                return new Attendee(attendee);
            return null;
        }

        public Attendee ItemByName(string ItemByName)
        {
            // The lookup name is forwarded unchanged. A null COM result yields null instead of a
            // wrapper.
            var attendee = attendees.GetType().InvokeMember("ItemByName", BindingFlags.InvokeMethod, null, attendees, new object[] { ItemByName });
            if (attendee != null)
                return new Attendee(attendee);
            return null;
        }

        public bool Remove(long index)
        {
            // Wrappers already handed out for the removed element are not disposed by this call.
            return Convert.ToBoolean(attendees.GetType().InvokeMember("Remove", BindingFlags.InvokeMethod, null, attendees, new object[] { index }).ToString());
        }

        public bool RemoveByName(string name)
        {
            // Removal by name returns the COM result parsed as bool, so text other than "True" or
            // "False" throws FormatException.
            return Convert.ToBoolean(attendees.GetType().InvokeMember("RemoveByName", BindingFlags.InvokeMethod, null, attendees, new object[] { name }).ToString());
        }
    }
}
