using System;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// Event arguments for the PostCloneDesignerObject event.
    /// </summary>
    public class PostCloneDesignerObjectEventArgs : EventArgs
    {
        private DesignerObject _clone;

        /// <summary>
        /// Creates a new  PostCloneDesignerObjectEventArgs object.
        /// </summary>
        /// <param name="clone">The DesignerObject clone to be associated with
        /// this EventArgs instance.</param>
        /// <remarks>Normally, you should not instantiate this class yourself; it is
        /// used by the underlying classes.</remarks>
        public PostCloneDesignerObjectEventArgs(DesignerObject clone)
        {
            this._clone = clone;
        }

        /// <summary>
        /// Returns the DesignerObject clone associated with this event.
        /// </summary>
        /// <value>The DesignerObject clone.</value>
        public DesignerObject Clone
        {
            get { return _clone; }
        }
    }
}
