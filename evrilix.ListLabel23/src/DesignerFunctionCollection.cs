using System;
using System.Collections;
using System.Diagnostics.CodeAnalysis;
using System.Security;
using System.Security.Permissions;
using evrilix.ListLabel23.DesignerExtensions;

namespace evrilix.ListLabel23 {
    /// <summary>
    /// Collection of DesignerFunction objects
    /// </summary>
    public class DesignerFunctionCollection : CollectionBase {
        #region Indexers
        /// <summary>
        /// Get/set the element at index
        /// </summary>
        public IDesignerFunction this[int index] {
            // Only the upper bound is checked here. A negative index falls through to List, which
            // throws ArgumentOutOfRangeException.
            get {
                if (index > List.Count - 1) {
                    throw new IndexOutOfRangeException();
                }

                return (IDesignerFunction)List[index];
            }

            set { List[index] = value; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Add a new DesignerFunction to the collection
        /// </summary>
        /// <param name="value">The DesignerFunction to add</param>
        /// <returns>The index of the new item</returns>
        public int Add(IDesignerFunction value) {
            // CollectionBase validates the item on insert and throws ArgumentNullException for
            // null. Duplicates are accepted.
            return List.Add(value);
        }

        /// <summary>
        /// Add the contents of the array to the collection
        /// </summary>
        /// <param name="value">Array of DesignerFunction objects</param>
        public void AddRange(IDesignerFunction[] value) {
            // A null array throws NullReferenceException. Items are appended in array order.
            for (int i = 0; i < value.Length; i++) {
                Add(value[i]);
            }
        }

        /// <summary>
        /// Add the contents of the collection to the collection
        /// </summary>
        /// <param name="value"></param>
        public void AddRange(DesignerFunctionCollection value) {
            for (int i = 0; i < value.Count; i++) {
                Add(value[i]);
            }
        }

        /// <summary>
        /// Whether the collection contains the specified value
        /// </summary>
        /// <param name="value">The value to check</param>
        /// <returns>True or false</returns>
        public bool Contains(IDesignerFunction value) {
            // Membership uses Equals, which for these components compares references.
            return List.Contains(value);
        }

        /// <summary>
        /// Add the contents of the collection to the specified array
        /// </summary>
        public void CopyTo(IDesignerFunction[] array, int index) {
            List.CopyTo(array, index);
        }

        public int IndexOf(IDesignerFunction value) {
            return List.IndexOf(value);
        }

        public void Insert(int index, IDesignerFunction value) {
            List.Insert(index, value);
        }

        /// <summary>
        /// Returns the strongly-typed enumerator for this collection
        /// </summary>
        public DesignerFunctionEnumerator GetEnumerator() {
            return new DesignerFunctionEnumerator(this);
        }

        public void Remove(IDesignerFunction value) {
            List.Remove(value);
        }
        #endregion

        #region Enumerator
        /// <summary>
        /// Typed wrapper over the enumerator of the list, so foreach yields IDesignerFunction
        /// without a cast. Changing the collection while enumerating makes the base enumerator
        /// throw InvalidOperationException.
        /// </summary>
        public class DesignerFunctionEnumerator : System.Collections.IEnumerator {
            private System.Collections.IEnumerator baseEnumerator;
            private System.Collections.IEnumerable temp;

            public DesignerFunctionEnumerator(DesignerFunctionCollection mappings) {
                this.temp = ((System.Collections.IEnumerable)(mappings));
                this.baseEnumerator = temp.GetEnumerator();
            }

            public IDesignerFunction Current {
                get {
                    // Throws InvalidCastException only if a non-IDesignerFunction item entered
                    // through the untyped IList interface.
                    return (IDesignerFunction)(this.baseEnumerator.Current);
                }
            }

            object System.Collections.IEnumerator.Current {
                get {
                    return baseEnumerator.Current;
                }
            }

            public bool MoveNext() {
                return baseEnumerator.MoveNext();
            }

            bool System.Collections.IEnumerator.MoveNext() {
                return baseEnumerator.MoveNext();
            }

            public void Reset() {
                baseEnumerator.Reset();
            }

            void System.Collections.IEnumerator.Reset() {
                baseEnumerator.Reset();
            }
        }
        #endregion
    }
}
