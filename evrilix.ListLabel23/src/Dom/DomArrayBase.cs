namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// a base class to access dom arrays
    /// </summary>
    public abstract class DomArrayBase<T> : DomItem where T : DomItem
    {
        /// <summary>
        /// The new wrapper shares the parent and handle of the passed item instead of creating a
        /// separate DOM node.
        /// </summary>
        internal DomArrayBase(DomItem item) : base(item.Parent, item.Handle) { }

        /// <summary>
        /// the number of items within the dom item
        /// <note type="note">
        ///   An exception is raised if the dom item is not accessable (LL_UnknownProperty_Exception).
        /// </note>
        /// </summary>
        public virtual int Length { get { return ItemCount; } }
        /// <summary>
        /// Gives untyped access to the base indexer, which the abstract typed indexer hides.
        /// </summary>
        public DomItem BaseGetItem(int index) { return base[index]; }

        /// <summary>
        /// indexed access to a <see cref="DomItem"/>
        /// </summary>
        /// <value><see cref="DomItem"/> object</value>
        public abstract T this[int index] { get; }
    }
}
