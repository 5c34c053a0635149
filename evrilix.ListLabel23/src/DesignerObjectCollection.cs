using System;
using System.Collections.Generic;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// Represents a collection of <see cref="DesignerObject" />.
    /// </summary>
    public class DesignerObjectCollection : System.Collections.CollectionBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DesignerObjectCollection"/> class.
        /// </summary>
        public DesignerObjectCollection() : base()
        {
        }


        /// <summary>
        /// Gets or sets the <see cref="DesignerObject"/> at the specified index.
        /// </summary>
        public DesignerObject this[int index]
        {
            get
            {
                if (index > this.List.Count - 1)
                    throw new IndexOutOfRangeException();
                return (DesignerObject)this.List[index];
            }
            set
            {
                this.List[index] = value;
            }
        }

        /// <summary>
        /// Adds the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        public int Add(DesignerObject value)
        {
            return this.List.Add(value);
        }

        /// <summary>
        /// Adds an array of values.
        /// </summary>
        /// <param name="value">The value.</param>
        public void AddRange(DesignerObject[] value)
        {
            for (int i = 0; i < value.Length; i++)
            {
                Add(value[i]);
            }
        }

        /// <summary>
        /// Adds a collection of values.
        /// </summary>
        /// <param name="value">The value.</param>
        public void AddRange(DesignerObjectCollection value)
        {
            for (int i = 0; i < value.Count; i++)
            {
                Add(value[i]);
            }
        }

        /// <summary>
        /// Determines whether the specified value exists in this collection.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>
        /// 	<c>true</c> if this instance contains the specified value; otherwise, <c>false</c>.
        /// </returns>
        public bool Contains(DesignerObject value)
        {
            return this.List.Contains(value);
        }

        /// <summary>
        /// Copies to array.
        /// </summary>
        /// <param name="array">The array.</param>
        /// <param name="index">The index.</param>
        public void CopyTo(DesignerObject[] array, int index)
        {
            this.List.CopyTo(array, index);
        }

        /// <summary>
        /// Indexes the of the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        public int IndexOf(DesignerObject value)
        {
            return this.List.IndexOf(value);
        }

        /// <summary>
        /// Inserts a value at the specified index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <param name="value">The value.</param>
        public void Insert(int index, DesignerObject value)
        {
            this.List.Insert(index, value);
        }

        /// <summary>
        /// Gets the enumerator.
        /// </summary>
        public new DesignerObjectEnumerator GetEnumerator()
        {
            return new DesignerObjectEnumerator(this);
        }

        /// <summary>
        /// Causes a value to be removed from the collection.
        /// </summary>
        /// <param name="value">The value.</param>
        public void Remove(DesignerObject value)
        {
            this.List.Remove(value);
        }

        #region additional enumerator class
        /// <summary>
        /// Provides a typed enumerator for the parent class
        /// </summary>
        public class DesignerObjectEnumerator : System.Collections.IEnumerator
        {
            private System.Collections.IEnumerator baseEnumerator;
            private System.Collections.IEnumerable temp;

            /// <summary>
            /// Initializes a new DesignerObjectEnumerator object.
            /// </summary>
            /// <param name="mappings">Thez underlying collection to enumerate.</param>
            public DesignerObjectEnumerator(DesignerObjectCollection mappings)
            {
                this.temp = (System.Collections.IEnumerable)(mappings);
                this.baseEnumerator = temp.GetEnumerator();
            }

            /// <summary>
            /// The current <c>DesignerObject</c>.
            /// </summary>
            public DesignerObject Current
            {
                get
                {
                    return (DesignerObject)(this.baseEnumerator.Current);
                }
            }
            object System.Collections.IEnumerator.Current
            {
                get
                {
                    return (this.baseEnumerator.Current);
                }
            }

            /// <summary>
            /// Advances to the next <c>DesignerObject</c> object in the collection.
            /// </summary>
            public bool MoveNext()
            {
                return baseEnumerator.MoveNext();
            }
            bool System.Collections.IEnumerator.MoveNext()
            {
                return baseEnumerator.MoveNext();
            }

            /// <summary>
            /// Resets the enumerator to the start of the collection.
            /// </summary>
            public void Reset()
            {
                baseEnumerator.Reset();
            }
            void System.Collections.IEnumerator.Reset()
            {
                baseEnumerator.Reset();
            }
        }
        #endregion        
    }
}
