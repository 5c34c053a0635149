namespace evrilix.ListLabel23.Dom
{
    using System.Collections;

    /// <summary>
    /// generic class to implement <see cref="IEnumerator"/> for some collection classes within this wrapper
    /// </summary>
    public class CollectionEnumerator<T> : IEnumerator
    {
        internal CollectionEnumerator(DomCollectionBase collection)
		{
			// The collection is kept as well as its enumerator; Current, MoveNext and Reset all
			// pass straight through to that base enumerator.
			source = collection;
			baseEnumerator = source.GetEnumerator();
		}

		private IEnumerator baseEnumerator;
		private IEnumerable source;

		/// <summary>
        /// returns the current item reference
        /// </summary>
        /// <value>an item reference</value>
        public T Current { get { return (T)this.baseEnumerator.Current; } }
        /// <summary>
        /// The explicit interface members behave exactly like the public ones; the typed Current
        /// casts to T and throws if an item has a different type.
        /// </summary>
        object IEnumerator.Current { get { return this.baseEnumerator.Current; } }

		/// <summary>
        /// advances the enumerator to the next field of the enumeration
        /// </summary>
        /// <returns>true if the enumerator was successfully advanced to the next element; 
        /// false if the enumerator has passed the end of the enumeration. </returns>
        public bool MoveNext() { return this.baseEnumerator.MoveNext(); }
        bool IEnumerator.MoveNext() { return this.baseEnumerator.MoveNext(); }

		/// <summary>
        /// sets the enumerator to its initial position
        /// </summary>
        public void Reset() { this.baseEnumerator.Reset(); }
        void IEnumerator.Reset() { this.baseEnumerator.Reset(); }
	}
}
