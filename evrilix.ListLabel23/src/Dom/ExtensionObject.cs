#pragma warning disable 1591

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    ///  Container class that holds methods and properties to handle a evrilix visual object.
    /// </summary>
    public class ExtensionObject : ObjectBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ExtensionObject"/> class.
        /// </summary>
        public ExtensionObject(string objectName, CollectionObjectBases objectCollection) : this(objectName, objectCollection, objectCollection.Count)
        {
        }

		/// <summary>
		/// Initializes a new instance of the <see cref="ExtensionObject"/> class.
		/// </summary>
		public ExtensionObject(string objectName, CollectionObjectBases objectCollection, int index) : base("LLX:" + objectName, objectCollection, index)
		{
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ExtensionObject"/> class.
		/// </summary>
		internal ExtensionObject(string objectName, DomItem item) : base("LLX:" + objectName, item)
		{
		}
	}
}
