/*
 * Wraps a late-bound container list and looks up containers by name through reflection, returning
 * each match in a new Container wrapper. Construction gives the object to a Finalizer and
 * registers this wrapper with ObjectRefList; Dispose forwards to that Finalizer.
 */
namespace evrilix.cRM.COM
{
    using System;
    using System.Diagnostics;
    using System.Reflection;

    public class ListContainers : IDisposable
    {
        private object listContainers;
        private Finalizer finalizer = null;

        public ListContainers(object listContainers)
        {
            this.listContainers = listContainers;

            finalizer = new Finalizer(this.listContainers);
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating ListContainers!");
        }

        ~ListContainers()
        {
            Dispose();
        }

        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) ListContainers!");
            if (finalizer != null)
            {
                finalizer.Dispose();
            }
        }

        public Container ItemByName(string name)
        {
            object[] args = new object[1];
            args[0] = name;
            object container = listContainers.GetType().InvokeMember("ItemByName", BindingFlags.InvokeMethod, null, listContainers, args);
            // A null lookup result gives null here rather than a Container around null, and every
            // successful call builds a fresh Container.
            if (container != null)
            {
                return new Container(container);
            }
            return null;
        }
    }
}
