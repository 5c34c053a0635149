/*
 * Wraps a late-bound list object and reads its item count and its items by index through
 * reflection, handing back plain .NET values. Construction gives the object to a Finalizer and
 * adds this wrapper to ObjectRefList; Dispose, whether called directly or from the destructor,
 * passes on to that Finalizer.
 */
namespace evrilix.cRM.COM
{
    using System;
    using System.Diagnostics;
    using System.Reflection;

    public class ListCodeDefinitions : IDisposable
    {
        private object listCodeDefinitions;
        private Finalizer finalizer = null;

        public ListCodeDefinitions(object codeDefinitions)
        {
            listCodeDefinitions = codeDefinitions;

            finalizer = new Finalizer(listCodeDefinitions);
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating ListCodeDefinitions!");
        }

        ~ListCodeDefinitions()
        {
            Dispose();
        }

        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) ListCodeDefinitions!");
            if (finalizer != null)
            {
                finalizer.Dispose();
            }
        }

        public long Count
        {
            get
            {
                // The result is turned into text and parsed as Int64, so a null result throws
                // NullReferenceException and non-numeric text throws FormatException.
                return Int64.Parse(listCodeDefinitions.GetType().InvokeMember("Count", BindingFlags.GetProperty, null, listCodeDefinitions, null).ToString());
            }
        }

        public string Item(int index)
        {
            object[] args = new object[1];
            args[0] = index;
            // The index is passed on unchecked, and the wrapped object decides its valid range; a
            // null result throws NullReferenceException at ToString.
            return listCodeDefinitions.GetType().InvokeMember("Item", BindingFlags.InvokeMethod, null, listCodeDefinitions, args).ToString();
        }
    }
}
