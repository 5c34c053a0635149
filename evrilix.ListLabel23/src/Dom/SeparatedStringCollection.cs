using System.Collections.ObjectModel;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Collection for a string with separated fields, where the so-called separator character is used as the delimiter between the elements of the list. The default separator character is the horizontal tab character (<c>\t</c>, <c>Chr(9)</c>).</summary>
    public class SeparatedStringCollection: Collection<string>
    {
        /// <summary>
        /// The object whose property holds the joined string; every change to the list is written
        /// back to it.
        /// </summary>
        DomItem _parent;

        /// <summary>Constructor for the class with tab stop as separator.</summary>
        /// <param name="parent"><see cref="DomItem"/> for which the separated string is managed.</param>
        /// <param name="propertyName">Name of the separated string property.</param>
        // Constructor with tabulator as default separator:
        public SeparatedStringCollection(DomItem parent, string propertyName) : this(parent, propertyName, "\t")
        {
        }

        /// <summary>
        /// Name of the property on _parent that is read once in the constructor and rewritten on
        /// every change.
        /// </summary>
        string _propertyName = string.Empty;
        /// <summary>
        /// Joining and splitting both use this same string, so items that contain it cannot be
        /// stored intact.
        /// </summary>
        string _separator = string.Empty;

        /// <summary>Constructor for a separated string collection that takes a custom separator string (separator).</summary>
        /// <param name="parent"><see cref="DomItem"/> for which the separated string is managed.</param>
        /// <param name="propertyName">Name of the separated string property.</param>
        /// <param name="separator">Custom separator for the collection.</param>
        public SeparatedStringCollection(DomItem parent, string propertyName, string separator)
        {
            _parent = parent;
            _propertyName = propertyName;
            _separator = separator;

            // RemoveEmptyEntries drops empty fields: "a\t\tb" loads as two items, and an empty
            // property gives an empty list.
            string[] parts = _parent.GetProperty(_propertyName).Split(new string[] { _separator }, System.StringSplitOptions.RemoveEmptyEntries);
            foreach (string part in parts)
            {
                // Items.Add writes to the inner list directly and skips InsertItem, so loading
                // does not write the property back.
                Items.Add(part);
            }
        }

        /// <summary>Inserts a string item into the collection.</summary>
        /// <param name="index">Zero-based index used for insertion.</param>
        /// <param name="item">String to be inserted.</param>
        protected override void InsertItem(int index, string item)
        {
            // Every insert rewrites the whole property string, so adding n items one at a time
            // joins the list n times.
            base.InsertItem(index, item);
            // The property must be rewritten after the base insert so that it includes the new
            // item.
            SetTabSeparatedString();
        }

        /// <summary>Copies the collection from another <c>SeparatedStringCollection</c> instance.</summary>
        /// <param name="source">Source instance of <c>SeparatedStringCollection</c> that should be copied.</param>
        /// <remarks>If <paramref name="source"/> does not contain any elements, the initial state of the collection is created (a collection without items).</remarks>
        public void CopyFrom(SeparatedStringCollection source)
        {
            // The property is cleared first so that an empty source leaves it empty; the loop
            // below would not write it otherwise.
            _parent.SetProperty(_propertyName, string.Empty);
            // Clear goes through ClearItems, which writes the now empty list to the property.
            Clear();

            // An empty source leaves both the list and the property empty.
            if (source.Count > 0)
            {
                foreach (var x in source.Items)
                {
                    // base.InsertItem skips the write-back in the override, so the property is
                    // written only once after the loop.
                    base.InsertItem(Count, x);
                }
                SetTabSeparatedString();
            }
        }

        /// <summary>Removes an item from the collection.</summary>
        /// <param name="index">Zero-based index of the item to be removed.</param>
        protected override void RemoveItem(int index)
        {
            // Removing an item rewrites the full joined string, exactly as inserting does.
            base.RemoveItem(index);
            SetTabSeparatedString();
        }

        /// <summary>Replaces the item at the given index.</summary>
        /// <param name="index">Zero-based index of the item to be replaced.</param>
        /// <param name="item">New string for the item.</param>
        protected override void SetItem(int index, string item)
        {
            base.SetItem(index, item);
            SetTabSeparatedString();
        }

        /// <summary>Removes all items from the collection.</summary>
        protected override void ClearItems()
        {
            base.ClearItems();
            SetTabSeparatedString();
        }

        /// <summary>
        /// Writes the current items joined by _separator into the property, for example ["a","b"]
        /// with a tab gives "a\tb".
        /// </summary>
        private void SetTabSeparatedString()
        {
            // The items are copied into an array because string.Join needs a sequence.
            var s = new string[Count];
            CopyTo(s, 0);
            _parent.SetProperty(_propertyName, string.Join(_separator, s));
        }
    }
}
