/*
 * Exposes a late-bound recurrence object's properties as typed .NET properties. Each getter reads
 * the property of the same name by reflection, turns the result into text and parses it back as
 * long, DateTime or bool, while each setter boxes the value into a one-element argument array and
 * sets that property. Construction stores the object, hands it to a Finalizer and registers the
 * wrapper in ObjectRefList, and Dispose, whether called directly or from the destructor, forwards
 * to that Finalizer.
 */
namespace evrilix.cRM.COM
{
    using System;
    using System.Diagnostics;
    using System.Reflection;

    public class RecurrencePattern : IDisposable
    {
        private object recurrencePattern;
        /// <summary>
        /// Stays null only if creating the Finalizer throws; the destructor still runs on such an
        /// object, which is the case the null check in Dispose covers.
        /// </summary>
        private Finalizer finalizer = null;

        public RecurrencePattern(object recurrencePattern)
        {
            this.recurrencePattern = recurrencePattern;

            finalizer = new Finalizer(this.recurrencePattern);
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating RecurrencePattern!");
        }

        /// <summary>
        /// Runs on the finalizer thread and reuses Dispose, so the Finalizer's Dispose can be
        /// reached here as well as from an explicit call.
        /// </summary>
        ~RecurrencePattern()
        {
            Dispose();
        }

        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) RecurrencePattern!");
            if (finalizer != null)
            {
                finalizer.Dispose();
            }
        }

        /// <summary>
        /// True when the constructor received a null reference; every other member calls GetType on
        /// that field and would throw NullReferenceException, so callers test this first.
        /// </summary>
        public bool IsNull()
        {
            return recurrencePattern == null;
        }
        
        public long DayOfMonth
        {
            get
            {
                // Parsing goes through the result's text: a returned 15 becomes "15" and then 15L,
                // a null result throws NullReferenceException, and text that is not an integer
                // throws FormatException.
                return Int64.Parse(recurrencePattern.GetType().InvokeMember("DayOfMonth", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("DayOfMonth", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public long DayOfWeekMask
        {
            get
            {
                // Returned as a single long; no bits are split apart in this wrapper.
                return Int64.Parse(recurrencePattern.GetType().InvokeMember("DayOfWeekMask", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("DayOfWeekMask", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public long Duration
        {
            get
            {
                return Int64.Parse(recurrencePattern.GetType().InvokeMember("Duration", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("Duration", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public DateTime EndTime
        {
            get
            {
                // If the result is a DateTime, its default current-culture text has no fractional
                // seconds, so 09:30:15.250 reads back as 09:30:15; DateTime.Parse also reads the
                // text in the current culture.
                return DateTime.Parse(recurrencePattern.GetType().InvokeMember("EndTime", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("EndTime", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public long Instance
        {
            get
            {
                return Int64.Parse(recurrencePattern.GetType().InvokeMember("Instance", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("Instance", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public long Interval
        {
            get
            {
                // Int64.Parse reads the text using the current culture's number format.
                return Int64.Parse(recurrencePattern.GetType().InvokeMember("Interval", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("Interval", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public long MonthOfYear
        {
            get
            {
                return Int64.Parse(recurrencePattern.GetType().InvokeMember("MonthOfYear", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("MonthOfYear", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public bool NoEndDate
        {
            get
            {
                // Boolean.Parse accepts only the text True or False, in any case and with
                // surrounding spaces allowed; a numeric result such as -1 throws FormatException.
                return Boolean.Parse(recurrencePattern.GetType().InvokeMember("NoEndDate", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("NoEndDate", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public DateTime PatternEndDate
        {
            get
            {
                // Goes through the same text round trip as EndTime, so any part of the time finer
                // than a second is lost.
                return DateTime.Parse(recurrencePattern.GetType().InvokeMember("PatternEndDate", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("PatternEndDate", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public DateTime PatternStartDate
        {
            get
            {
                return DateTime.Parse(recurrencePattern.GetType().InvokeMember("PatternStartDate", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("PatternStartDate", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public long RecurrenceType
        {
            get
            {
                // Returned as the raw number the wrapped object reports; no mapping to an
                // enumeration is done here.
                return Int64.Parse(recurrencePattern.GetType().InvokeMember("RecurrenceType", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                recurrencePattern.GetType().InvokeMember("RecurrenceType", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }

        public DateTime StartTime
        {
            get
            {
                return DateTime.Parse(recurrencePattern.GetType().InvokeMember("StartTime", BindingFlags.GetProperty, null, recurrencePattern, null).ToString());
            }
            set
            {
                object[] args = new object[1];
                args[0] = value;
                // The DateTime is passed boxed as it is; only the getter goes through text, so a
                // value written and then read back can differ below one second.
                recurrencePattern.GetType().InvokeMember("StartTime", BindingFlags.SetProperty, null, recurrencePattern, args);
            }
        }
    }
}
