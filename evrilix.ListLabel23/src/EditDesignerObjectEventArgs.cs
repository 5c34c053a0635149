using System;
using System.Windows.Forms;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// Event arguments for the EditDesignerObject event.
    /// </summary>
    public class EditDesignerObjectEventArgs : EventArgs, IDisposable
    {
        private IntPtr _hWnd;
        private DesignerWindow _designerWindow;

        /// <summary>
        /// Creates a new EditDesignerObjectEventArgs object.
        /// </summary>
        /// <param name="hWnd">A handle to the parent window.</param>
        /// <remarks>Normally, you should not instantiate this class yourself; it is
        /// used by the <see cref="DesignerObject" /> class.</remarks>
        public EditDesignerObjectEventArgs(IntPtr hWnd) : base()
        {
            _hWnd = hWnd;
        }

        /// <summary>
        /// Gets an IWin32Window representing the parent window.
        /// </summary>
        /// <value>The designer window.</value>
        /// <remarks>
        /// The designer window parent window is the designer itself.
        /// This IWin32Window implementation lets you easily open dialogs, in which case the designer
        /// automatically disable feedback to LL and prevent user input until the dialog closes.
        /// </remarks>
        public IWin32Window DesignerWindow
        {
            get { 
                if(_designerWindow == null)
                    _designerWindow = new DesignerWindow(_hWnd);
                return _designerWindow;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this designer object has changed its
        /// properties etc.
        /// </summary>
        /// <value><c>true</c> if this designer object has changed; otherwise, <c>false</c>.</value>
        public bool HasChanged { get; set; }

        #region IDisposable Members

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="EditDesignerObjectEventArgs"/> is reclaimed by garbage collection.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~EditDesignerObjectEventArgs()
        {
            Dispose(false);
        }

        private bool disposed;

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="EditDesignerObjectEventArgs"/> is reclaimed by garbage collection.
        /// </summary>
        /// <param name="disposing">if set to <c>true</c> free all referenced objects; otherwise <c>false</c>.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing && _designerWindow != null)
                    _designerWindow.Dispose();
                disposed = true;
            }
        }
        #endregion
    }
}
