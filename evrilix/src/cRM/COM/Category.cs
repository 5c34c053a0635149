using System;
using System.Diagnostics;
using System.Reflection;

#pragma warning disable 1591

// ReSharper disable once CheckNamespace
namespace evrilix.cRM.COM
{
    /// <summary>
    /// Class that represents a Category
    /// </summary>
    public class Category : IDisposable
    {
        /// <summary>
        /// The host's category object, reached by member name at run time.
        /// </summary>
        private readonly object category;
        private Finalizer finalizer;

        /// <summary>
        /// Creates a new instance of Category
        /// </summary>
        /// <param name="Attendees"></param>
        public Category(object Attendees)
        {
            category = Attendees;

            finalizer = new Finalizer(category);
            ObjectRefList.Instance.Add(this);
            Trace.WriteLine(">>>>>>>>>>> Creating Category!");
        }

        /// <summary>
        /// Deconstructor
        /// </summary>
        ~Category()
        {
            Dispose();
        }

        /// <summary>
        /// Frees referenced COM object that represents Category with the next GC collect
        /// </summary>
        public void Dispose()
        {
            Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Category!");
            finalizer?.Dispose();
        }

        /// <summary>
        /// Checks if Category is valid and returns value accordingly
        /// </summary>
        /// <returns></returns>        
        public bool IsNull()
        {
            return category == null;
        }

        /// <summary>
        /// Kept as text, so a numeric identifier from the host comes back in its printed form.
        /// </summary>
        public string ID => category.GetType().InvokeMember("ID", BindingFlags.GetProperty, null, category, null).ToString();

        public string Name => category.GetType().InvokeMember("Name", BindingFlags.GetProperty, null, category, null).ToString();

        /// <summary>
        /// Parsed from text into a long; a fractional or empty value throws.
        /// </summary>
        public long Symbol => Convert.ToInt64(category.GetType().InvokeMember("Symbol", BindingFlags.GetProperty, null, category, null).ToString());
    }
}
