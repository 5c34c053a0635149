/*
 * Wraps a late-bound appointment object from the CRM's COM interface and exposes its members as
 * typed .NET properties and methods. The constructor ties the raw object to a Finalizer and
 * registers the wrapper in ObjectRefList.Instance. Dispose hands release to that Finalizer,
 * whether it is called directly or from the destructor. Every member reaches the object by name
 * through Type.InvokeMember and turns the result into a string, then into bool, long or DateTime
 * where needed. Collection-valued members return new Attendees, Categories, Links or
 * RecurrencePattern wrappers, which follow the same lifetime pattern.
 */
using System;
using System.Diagnostics;
using System.Reflection;

#pragma warning disable 1591

// ReSharper disable once CheckNamespace
namespace evrilix.cRM.COM
{
    /// <summary>
    /// Class that represents a Appointment
    /// </summary>
    public class Appointment : IDisposable
    {
        /// <summary>
        /// Raw object from the CRM. Every member below dispatches on it by name, so its member set
        /// is only resolved at call time. It is readonly, so it stays the same reference that was
        /// handed to the Finalizer.
        /// </summary>
        private readonly object appointment;
        /// <summary>
        /// Owns the release of the wrapped object. It is assigned once in the constructor and never
        /// cleared.
        /// </summary>
        private Finalizer finalizer;

        /// <summary>
        /// Creates a new instance of Appointment
        /// </summary>
        /// <param name="appointment"></param>
        public Appointment(object appointment)
        {
            // A null argument is accepted. IsNull then reports true, and any other member would
            // throw because it calls GetType on this field.
            this.appointment = appointment;

            // The Finalizer receives the same reference stored above. Releasing the object goes
            // through it, not through this class.
            finalizer = new Finalizer(this.appointment);
            // Every wrapper instance registers here, including each one created by the collection
            // getters below.
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating Appointment!");
        }

        /// <summary>
        /// Deconstructor
        /// </summary>
        ~Appointment()
        {
            // Runs during garbage collection and takes the same path as an explicit call. Dispose
            // does not call GC.SuppressFinalize, so an explicitly disposed wrapper can still reach
            // Dispose a second time from here.
            Dispose();
        }

        /// <summary>
        /// Frees referenced COM object that represents Appointment with the next GC collect
        /// </summary>
        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Appointment!");
            // The null check matters when the constructor threw before finalizer was assigned,
            // because the destructor still runs for that partly built instance.
            finalizer?.Dispose();
        }

        /// <summary>
        /// Checks if Appointment is valid and returns value accordingly
        /// </summary>
        /// <returns></returns>        
        public bool IsNull()
        {
            // Checks only the reference held by this wrapper and does not query the COM object.
            return appointment == null;
        }


        public string ActionData
        {
            // Pattern shared by every string getter: read by name with BindingFlags.GetProperty,
            // then call ToString. A null result makes ToString throw, so these getters never
            // return null.
            get => appointment.GetType().InvokeMember("ActionData", BindingFlags.GetProperty, null, appointment, null).ToString();
            // Pattern shared by every setter: the value is passed as the single argument of a
            // SetProperty call.
            set => appointment.GetType().InvokeMember("ActionData", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public string ActionID
        {
            get => appointment.GetType().InvokeMember("ActionID", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("ActionID", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public bool AllDayEvent
        {
            // Boolean getters parse the text with Convert.ToBoolean, which accepts only "True" or
            // "False", ignoring case. A boxed true becomes "True" and then true, while text such
            // as "1" or "-1" throws FormatException.
            get => Convert.ToBoolean(appointment.GetType().InvokeMember("AllDayevent", BindingFlags.GetProperty, null, appointment, null).ToString());
            set => appointment.GetType().InvokeMember("AllDayEvent", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public Attendees Attendees
        {
            get
            {
                // The raw collection is fetched on every access and, when non-null, wrapped in a
                // fresh Attendees that registers itself in ObjectRefList. Reading the property
                // twice therefore yields two separate wrappers.
                var attendees = appointment.GetType().InvokeMember("Attendees", BindingFlags.GetProperty, null, appointment, null);
                if (attendees != null)
                    return new Attendees(attendees);
                // A null collection comes back as null, not as a wrapper whose IsNull is true.
                return null;
            }
        }

        public string Body
        {
            get => appointment.GetType().InvokeMember("Body", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("Body", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public string BodyPlain
        {
            get => appointment.GetType().InvokeMember("BodyPlain", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("BodyPlain", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public Categories Categories
        {
            get
            {
                // Same fetch-then-wrap-or-null pattern as Attendees, producing a new Categories
                // wrapper per read.
                var categories = appointment.GetType().InvokeMember("Categories", BindingFlags.GetProperty, null, appointment, null);
                if (categories != null)
                    return new Categories(categories);
                return null;
            }
        }

        public string ChangeDate
        {
            // Returned as text, unlike CreationDate, so callers get the raw ToString form without
            // any date parsing.
            get => appointment.GetType().InvokeMember("ChangeDate", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("ChangeDate", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public string ChangeUser
        {
            get => appointment.GetType().InvokeMember("ChangeUser", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("ChangeUser", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public string Contact
        {
            get => appointment.GetType().InvokeMember("Contact", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("Contact", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        /// <summary>
        /// Read-only. Date getters format the result with ToString and reparse it with
        /// Convert.ToDateTime, both in the current culture. If the COM value is a DateTime, the
        /// default format drops milliseconds, so 10:15:30.750 comes back as 10:15:30.
        /// </summary>
        public DateTime CreationDate => Convert.ToDateTime(appointment.GetType().InvokeMember("CreationDate", BindingFlags.GetProperty, null, appointment, null).ToString());

        public string CreationUser => appointment.GetType().InvokeMember("CreationUser", BindingFlags.GetProperty, null, appointment, null).ToString();

        public DateTime End
        {
            get => Convert.ToDateTime(appointment.GetType().InvokeMember("End", BindingFlags.GetProperty, null, appointment, null).ToString());
            // The setter passes the DateTime itself, so writes skip the text round trip that reads
            // go through.
            set => appointment.GetType().InvokeMember("End", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public string ExtUserData1
        {
            get => appointment.GetType().InvokeMember("ExtUserData1", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("ExtUserData1", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public string ExtUserData2
        {
            get => appointment.GetType().InvokeMember("ExtUserData2", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("ExtUserData2", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public string HostDatabase
        {
            get => appointment.GetType().InvokeMember("HostDatabase", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("HostDatabase", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public string HostID
        {
            get => appointment.GetType().InvokeMember("HostID", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("HostID", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public string HostRecordID
        {
            get => appointment.GetType().InvokeMember("HostRecordID", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("HostRecordID", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        /// <summary>
        /// Read-only. It is parsed the same way as the other boolean getters.
        /// </summary>
        public bool IsRecurring => Convert.ToBoolean(appointment.GetType().InvokeMember("IsRecurring", BindingFlags.GetProperty, null, appointment, null).ToString());

        public long Importance
        {
            // Numeric getters parse the text with Convert.ToInt64, so "2" gives 2. Text with a
            // fractional part or group separators throws FormatException.
            get => Convert.ToInt64(appointment.GetType().InvokeMember("Importance", BindingFlags.GetProperty, null, appointment, null).ToString());
            set => appointment.GetType().InvokeMember("Importance", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public Links Links
        {
            get
            {
                var links = appointment.GetType().InvokeMember("Links", BindingFlags.GetProperty, null, appointment, null);
                // Each read wraps a non-null result in a new Links wrapper and returns null
                // otherwise.
                if (links != null)
                    return new Links(links);
                return null;
            }
        }

        public string Location
        {
            get => appointment.GetType().InvokeMember("Location", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("Location", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public bool Private
        {
            get => Convert.ToBoolean(appointment.GetType().InvokeMember("Private", BindingFlags.GetProperty, null, appointment, null).ToString());
            set => appointment.GetType().InvokeMember("Private", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public RecurrencePattern RecurrencePattern
        {
            get
            {
                // Same wrap-or-null pattern. ClearRecurrencePattern below acts on the appointment
                // itself rather than through this wrapper.
                var recurrencePattern = appointment.GetType().InvokeMember("RecurrencePattern", BindingFlags.GetProperty, null, appointment, null);
                if (recurrencePattern != null)
                    return new RecurrencePattern(recurrencePattern);
                return null;
            }
        }

        public bool Reminder
        {
            get => Convert.ToBoolean(appointment.GetType().InvokeMember("Reminder", BindingFlags.GetProperty, null, appointment, null).ToString());
            set => appointment.GetType().InvokeMember("Reminder", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public long ReminderMinutesBeforeStart
        {
            // The getter parses the value like Importance. The setter sends the long boxed as
            // Int64.
            get => Convert.ToInt64(appointment.GetType().InvokeMember("ReminderMinutesBeforeStart", BindingFlags.GetProperty, null, appointment, null).ToString());
            set => appointment.GetType().InvokeMember("ReminderMinutesBeforeStart", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public DateTime Start
        {
            get => Convert.ToDateTime(appointment.GetType().InvokeMember("Start", BindingFlags.GetProperty, null, appointment, null).ToString());
            set => appointment.GetType().InvokeMember("Start", BindingFlags.SetProperty, null, appointment,  new object[] { value });
        }

        public string Subject
        {
            get => appointment.GetType().InvokeMember("Subject", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("Subject", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        public string TimeStamp
        {
            get => appointment.GetType().InvokeMember("TimeStamp", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("TimeStamp", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }

        /// <summary>
        /// Read-only, like CreationDate, CreationUser and IsRecurring, so no SetProperty call
        /// exists for it.
        /// </summary>
        public string UniqueID => appointment.GetType().InvokeMember("UniqueID", BindingFlags.GetProperty, null, appointment, null).ToString();

        public string User
        {
            get => appointment.GetType().InvokeMember("User", BindingFlags.GetProperty, null, appointment, null).ToString();
            set => appointment.GetType().InvokeMember("User", BindingFlags.SetProperty, null, appointment, new object[] { value });
        }


        public bool ClearRecurrencePattern()
        {
            // Methods call with BindingFlags.InvokeMethod and parse the returned value's text as
            // bool, the same way as the boolean properties. A return whose text is not "True" or
            // "False" throws FormatException rather than yielding false.
            return Convert.ToBoolean(appointment.GetType().InvokeMember("ClearRecurrencePattern", BindingFlags.InvokeMethod, null, appointment, null).ToString());
        }

        public bool Display()
        {
            // Called with no argument array. The overload below passes the modal flag as its only
            // argument.
            return Convert.ToBoolean(appointment.GetType().InvokeMember("Display", BindingFlags.InvokeMethod, null, appointment, null).ToString());
        }

        public bool Display(bool modal)
        {
            return Convert.ToBoolean(appointment.GetType().InvokeMember("Display", BindingFlags.InvokeMethod, null, appointment, new object[]{modal}).ToString());
        }

        public bool ExportAsiCal(string savePath)
        {
            // savePath is forwarded unchanged, with no check here on its form or on whether its
            // folder exists.
            return Convert.ToBoolean(appointment.GetType().InvokeMember("ExportAsiCal", BindingFlags.InvokeMethod, null, appointment, new object[] { savePath }).ToString());
        }

        public bool Remove()
        {
            // Acts on the COM object only. This wrapper stays registered and keeps its Finalizer,
            // so releasing it is still Dispose's job.
            return Convert.ToBoolean(appointment.GetType().InvokeMember("Remove", BindingFlags.InvokeMethod, null, appointment, null).ToString());
        }

        public bool Save()
        {
            // Setters above write straight to the COM object through SetProperty. This call
            // returns the object's own Save result parsed as bool.
            return Convert.ToBoolean(appointment.GetType().InvokeMember("Save", BindingFlags.InvokeMethod, null, appointment, null).ToString());
        }
    }
}
