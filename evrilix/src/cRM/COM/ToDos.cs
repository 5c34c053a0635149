using System;
using System.Diagnostics;
using System.Reflection;

#pragma warning disable 1591

// ReSharper disable once CheckNamespace
namespace evrilix.cRM.COM
{
    /// <summary>
    /// Class that represents a ToDos
    /// </summary>
    public class ToDos : IDisposable
    {
        /// <summary>
        /// Raw collection object. Every member dispatches on it by name.
        /// </summary>
        private readonly object toDos;
        private Finalizer finalizer;

        /// <summary>
        /// Creates a new instance of ToDos
        /// </summary>
        /// <param name="toDos"></param>
        public ToDos(object toDos)
        {
            // The field receives the same reference that the Finalizer below gets.
            this.toDos = toDos;

            finalizer = new Finalizer(this.toDos);
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating ToDos!");
        }

        /// <summary>
        /// Deconstructor
        /// </summary>
        ~ToDos()
        {
            Dispose();
        }

        /// <summary>
        /// Frees referenced COM object that represents ToDos with the next GC collect
        /// </summary>
        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) ToDos!");
            finalizer?.Dispose();
        }

        /// <summary>
        /// Checks if ToDos is valid and returns value accordingly
        /// </summary>
        /// <returns></returns>        
        public bool IsNull()
        {
            return toDos == null;
        }

        /// <summary>
        /// Parsed with Convert.ToInt64, so "4" gives 4, and a null COM result throws before
        /// parsing.
        /// </summary>
        public long Count => Convert.ToInt64(toDos.GetType().InvokeMember("Count", BindingFlags.GetProperty, null, toDos, null).ToString());

        public ToDo Add()
        {
            // Called with no arguments.
            var toDo = toDos.GetType().InvokeMember("Add", BindingFlags.InvokeMethod, null, toDos, null);

            return toDo != null ? new ToDo(toDo) : null;
        }

        public ToDo Item(long index)
        {
            // The index is boxed as Int64. Its base and range are left to the COM collection.
            var toDo = toDos.GetType().InvokeMember("Item", BindingFlags.InvokeMethod, null, toDos, new object[] { index });
            return toDo != null ? new ToDo(toDo) : null;
        }

        public ToDo ItemByUniqueID(string uniqueID)
        {
            ToDo toDo =  null;
            var toDoCOM = toDos.GetType().InvokeMember("ItemByUniqueID", BindingFlags.InvokeMethod, null, toDos, new object[]{uniqueID});
            if(toDoCOM != null)
                toDo = new ToDo(toDoCOM);
            return toDo;
        }

        public bool Remove(long index)
        {
            return Convert.ToBoolean(toDos.GetType().InvokeMember("Remove", BindingFlags.InvokeMethod, null, toDos, new object[] { index }).ToString());
        }

        public bool RemoveAll()
        {
            return Convert.ToBoolean(toDos.GetType().InvokeMember("RemoveAll", BindingFlags.InvokeMethod, null, toDos, null).ToString());
        }

        public bool SetFilter(long filterType, string hostDatabase, string hostRecordID, string userName)
        {
            // Arguments go in this order: filterType boxed as Int64, host database, host record
            // ID, user name. The meaning of filterType values is decided by the COM object.
            return Convert.ToBoolean(toDos.GetType().InvokeMember("SetFilter", BindingFlags.InvokeMethod, null, toDos, new object[]{filterType, hostDatabase, hostRecordID, userName}).ToString());
        }
    }
}
