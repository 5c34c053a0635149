/*
 * Presents a late-bound to-do item as a typed .NET object, with string, long, DateTime and bool
 * properties, wrappers for its attendee, category and link collections, and methods that display,
 * export, remove or save it. Every member calls Type.InvokeMember with the member's own name;
 * getters convert the result to text and parse it when the type is not string, and setters pass
 * the value in a one-element argument array. Construction stores the object, hands it to a
 * Finalizer and registers the wrapper in ObjectRefList, and Dispose, from callers or from the
 * destructor, forwards to that Finalizer.
 */
namespace evrilix.cRM.COM
{
    using System;
    using System.Diagnostics;
    using System.Reflection;

    public class ToDo : IDisposable
    {
        private object toDo;
        /// <summary>
        /// Set once in the constructor; it stays null only if the Finalizer could not be created,
        /// which Dispose checks before using it.
        /// </summary>
        private Finalizer finalizer = null;

        public ToDo(object toDo)
        {
            this.toDo = toDo;

            finalizer = new Finalizer(this.toDo);
            // Registration happens after the Finalizer exists, so ObjectRefList is given a wrapper
            // that is already tied to its Finalizer.
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating ToDo!");
        }

        /// <summary>
        /// Runs on the finalizer thread and reuses Dispose, so the Finalizer's Dispose can be
        /// reached both here and from an explicit call.
        /// </summary>
        ~ToDo()
        {
            Dispose();
        }

        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) ToDo!");
            if (finalizer != null)
            {
                finalizer.Dispose();
            }
        }

        /// <summary>
        /// True when the constructor got a null reference; every property and method below would
        /// then throw NullReferenceException from GetType, so callers check this before touching
        /// the item.
        /// </summary>
        public bool IsNull()
        {
            return toDo == null;
        }

        public string ActionID
        {
            get
            {
                // String getters call ToString on the result, so a null result throws
                // NullReferenceException instead of returning null, while an empty string comes
                // back unchanged.
                return toDo.GetType().InvokeMember("ActionID", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                // The setter boxes the value into the argument array, and SetProperty passes that
                // array's single element as the new property value.
                toDo.GetType().InvokeMember("ActionID", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string Body
        {
            get
            {
                // Body and BodyPlain are separate properties on the item, and this wrapper keeps
                // no link between them.
                return toDo.GetType().InvokeMember("Body", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("Body", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string BodyPlain
        {
            get
            {
                return toDo.GetType().InvokeMember("BodyPlain", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("BodyPlain", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public DateTime ChangeDate
        {
            get
            {
                // A DateTime result is formatted as current-culture text and parsed back, which
                // drops fractional seconds, so 14:05:10.900 reads as 14:05:10; text that the
                // current culture cannot parse throws FormatException.
                return DateTime.Parse(toDo.GetType().InvokeMember("ChangeDate", BindingFlags.GetProperty, null, toDo, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("ChangeDate", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string ChangeUser
        {
            get
            {
                return toDo.GetType().InvokeMember("ChangeUser", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("ChangeUser", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string Contact
        {
            get
            {
                return toDo.GetType().InvokeMember("Contact", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("Contact", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public DateTime CreationDate
        {
            get
            {
                // Uses the same round trip as ChangeDate, so a value written through the setter
                // may read back without its fractional seconds.
                return DateTime.Parse(toDo.GetType().InvokeMember("CreationDate", BindingFlags.GetProperty, null, toDo, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("CreationDate", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string CreationUser
        {
            get
            {
                return toDo.GetType().InvokeMember("CreationUser", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("CreationUser", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public DateTime End
        {
            get
            {
                // End is read and written on its own; nothing here checks it against Start.
                return DateTime.Parse(toDo.GetType().InvokeMember("End", BindingFlags.GetProperty, null, toDo, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("End", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string ExtUserData1
        {
            get
            {
                // Passed through as text with no length or format check in either direction.
                return toDo.GetType().InvokeMember("ExtUserData1", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("ExtUserData1", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string ExtUserData2
        {
            get
            {
                return toDo.GetType().InvokeMember("ExtUserData2", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("ExtUserData2", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string HostDatabase
        {
            get
            {
                return toDo.GetType().InvokeMember("HostDatabase", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("HostDatabase", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string HostID
        {
            get
            {
                return toDo.GetType().InvokeMember("HostID", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("HostID", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string HostRecordID
        {
            get
            {
                return toDo.GetType().InvokeMember("HostRecordID", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("HostRecordID", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public long Importance
        {
            get
            {
                // Returned as the number the item reports: a result of 2 gives 2L, and non-integer
                // text throws FormatException.
                return Int64.Parse(toDo.GetType().InvokeMember("Importance", BindingFlags.GetProperty, null, toDo, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("Importance", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public long PercentComplete
        {
            get
            {
                // Neither accessor checks the range; whatever the item returns is parsed, and
                // whatever is set is passed on.
                return Int64.Parse(toDo.GetType().InvokeMember("PercentComplete", BindingFlags.GetProperty, null, toDo, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("PercentComplete", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public bool Private
        {
            get
            {
                // Boolean.Parse takes only the text True or False in any case, so a numeric result
                // such as 0 or -1 throws FormatException.
                return Boolean.Parse(toDo.GetType().InvokeMember("Private", BindingFlags.GetProperty, null, toDo, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("Private", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public bool Reminder
        {
            get
            {
                // Uses the same parse rule as Private.
                return Boolean.Parse(toDo.GetType().InvokeMember("Reminder", BindingFlags.GetProperty, null, toDo, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("Reminder", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public long ReminderMinutesBeforeStart
        {
            get
            {
                // Read and written as a plain count with no tie to Reminder here, so setting the
                // minutes does not switch Reminder on in this wrapper.
                return Int64.Parse(toDo.GetType().InvokeMember("ReminderMinutesBeforeStart", BindingFlags.GetProperty, null, toDo, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("ReminderMinutesBeforeStart", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public DateTime Start
        {
            get
            {
                // Uses the same text round trip as ChangeDate, so Start and End can only be
                // compared to the second after they are read.
                return DateTime.Parse(toDo.GetType().InvokeMember("Start", BindingFlags.GetProperty, null, toDo, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("Start", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string Subject
        {
            get
            {
                return toDo.GetType().InvokeMember("Subject", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("Subject", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public string TimeStamp
        {
            get
            {
                // Kept as text, unlike the date properties, so no parsing or culture rules apply.
                return toDo.GetType().InvokeMember("TimeStamp", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("TimeStamp", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        /// <summary>
        /// Read-only in this wrapper, since only a getter is declared.
        /// </summary>
        public string UniqueID
        {
            get
            {
                return toDo.GetType().InvokeMember("UniqueID", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
        }

        public string User
        {
            get
            {
                return toDo.GetType().InvokeMember("User", BindingFlags.GetProperty, null, toDo, null).ToString();
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                toDo.GetType().InvokeMember("User", BindingFlags.SetProperty, null, toDo, args);
            }
        }

        public Attendees Attendees
        {
            get
            {
                // Each read builds a new Attendees wrapper around the returned object, so two
                // reads give two wrappers; a null result gives null.
                object attendees = toDo.GetType().InvokeMember("Attendees", BindingFlags.GetProperty, null, toDo, null);
                if (attendees != null)
                {
                    return new Attendees(attendees);
                }
                return null;
            }
        }

        public Categories Categories
        {
            get
            {
                // Follows the same pattern as Attendees: null stays null, and anything else gets a
                // fresh wrapper on each read.
                object categories = toDo.GetType().InvokeMember("Categories", BindingFlags.GetProperty, null, toDo, null);
                if (categories != null)
                {
                    return new Categories(categories);
                }
                return null;
            }
        }

        public Links Links
        {
            get
            {
                object links = toDo.GetType().InvokeMember("Links", BindingFlags.GetProperty, null, toDo, null);
                if (links != null)
                {
                    // As with Attendees, a null result gives null, and any other result is wrapped
                    // anew on each read.
                    return new Links(links);
                }
                return null;
            }
        }

        public bool Display()
        {
            // The call without arguments leaves the display mode to the item; the result text must
            // be True or False, or Boolean.Parse throws.
            return Boolean.Parse(toDo.GetType().InvokeMember("Display", BindingFlags.InvokeMethod, null, toDo, null).ToString());
        }

        public bool Display(bool modal)
        {
            object[] args = new object[1];
            args[0] = modal;
            // modal is the single argument of the same Display member, and reflection picks the
            // overload by the argument count.
            return Boolean.Parse(toDo.GetType().InvokeMember("Display", BindingFlags.InvokeMethod, null, toDo, args).ToString());
        }

        public bool ExportAsiCal(string savePath)
        {
            object[] args = new object[1];
            args[0] = savePath;
            // savePath is passed through unchecked, and the bool comes from parsing the method's
            // result text.
            return Boolean.Parse(toDo.GetType().InvokeMember("ExportAsiCal", BindingFlags.InvokeMethod, null, toDo, args).ToString());
        }

        public bool Remove()
        {
            // Remove does not dispose this wrapper; the bool comes from parsing the item's result
            // text.
            return Boolean.Parse(toDo.GetType().InvokeMember("Remove", BindingFlags.InvokeMethod, null, toDo, null).ToString());
        }

        public bool Save()
        {
            // Changes made through the setters go to the item as each one is set, and the bool
            // returned here comes from parsing the result text of Save.
            return Boolean.Parse(toDo.GetType().InvokeMember("Save", BindingFlags.InvokeMethod, null, toDo, null).ToString());
        }
    }
}
