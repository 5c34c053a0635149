/*
 * Wraps a late-bound category collection from the CRM's COM interface, as returned by
 * Appointment.Categories. A Finalizer over the raw object handles release, and each instance
 * registers in ObjectRefList.Instance. Dispose is reached either directly or from the destructor.
 * Add, Item and ItemByName wrap a non-null element in a new Category and return null otherwise.
 * Count and Remove parse the text of the COM result.
 */
using System;
using System.Diagnostics;
using System.Reflection;

#pragma warning disable 1591

// ReSharper disable once CheckNamespace
namespace evrilix.cRM.COM
{
    /// <summary>
    /// Class that represents Categories
    /// </summary>
    public class Categories : IDisposable
    {
        /// <summary>
        /// Raw collection object that every member dispatches on by name.
        /// </summary>
        private readonly object categories;
        private Finalizer finalizer;

        /// <summary>
        /// Creates a new instance of Categories
        /// </summary>
        /// <param name="Attendees"></param>
        public Categories(object Attendees)
        {
            // The constructor parameter keeps the name Attendees, but it carries the category
            // collection.
            categories = Attendees;

            finalizer = new Finalizer(categories);
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating Categories!");
        }

        /// <summary>
        /// Deconstructor
        /// </summary>
        ~Categories()
        {
            Dispose();
        }

        /// <summary>
        /// Frees referenced COM object that represents Categories with the next GC collect
        /// </summary>
        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Categories!");
            finalizer?.Dispose();
        }

        /// <summary>
        /// Checks if Category is valid and returns value accordingly
        /// </summary>
        /// <returns></returns>        
        public bool IsNull()
        {
            return categories == null;
        }

        /// <summary>
        /// Parsed with Convert.ToInt64, so "5" gives 5, and non-integer text throws
        /// FormatException.
        /// </summary>
        public long Count => Convert.ToInt64(categories.GetType().InvokeMember("Count", BindingFlags.GetProperty, null, categories, null).ToString());

        public Category Add()
        {
            // No arguments are passed. Each non-null result gets its own registered Category
            // wrapper.
            var category = categories.GetType().InvokeMember("Add", BindingFlags.InvokeMethod, null, categories, null);
            if (category != null)
                return new Category(category);
            return null;
        }

        public Category Item(long index)
        {
            // The index is boxed as Int64. Range checking is left to the COM collection.
            var category = categories.GetType().InvokeMember("Item", BindingFlags.InvokeMethod, null, categories, new object[]{index});
            if (category != null)
                return new Category(category);
            return null;
        }

        public Category ItemByName(string ItemByName)
        {
            // The name is forwarded unchanged, and a null result is returned as null.
            var category = categories.GetType().InvokeMember("ItemByName", BindingFlags.InvokeMethod, null, categories, new object[] { ItemByName });
            if (category != null)
                return new Category(category);
            return null;
        }

        public bool Remove(long index)
        {
            // Returns the COM result parsed as bool. Category wrappers for the removed element
            // stay alive until disposed.
            return Convert.ToBoolean(categories.GetType().InvokeMember("Remove", BindingFlags.InvokeMethod, null, categories, new object[] { index }).ToString());
        }

    }
}
