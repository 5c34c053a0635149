using System;
using System.Windows.Forms;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// Event Arguments for the CreateDesignerObject event.
    /// </summary>
    public class CreateDesignerObjectEventArgs : EventArgs, IDisposable
    {
        private IntPtr _hWnd;
        private DesignerWindow _designerWindow;

        /// <summary>
        /// Creates a new CreateDesignerObjectEventArgs instance.
        /// </summary>
        /// <param name="hWnd">A handle to the parent window.</param>
        /// <remarks>Normally, you should not instantiate this class yourself; it is
        /// used by the <see cref="DesignerObject" /> class.</remarks>
        public CreateDesignerObjectEventArgs(IntPtr hWnd) : base()
        {
            _hWnd = hWnd;
            this.Created = true;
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
            get
            {
                if (_designerWindow == null)
                    _designerWindow = new DesignerWindow(_hWnd);
                return _designerWindow;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the <see cref="DesignerObject"/> has been created.
        /// </summary>
        /// <value><c>true</c> if created; otherwise, <c>false</c>.</value>
        public bool Created { get; set; }

        #region IDisposable Members

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="CreateDesignerObjectEventArgs"/> is reclaimed by garbage collection.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~CreateDesignerObjectEventArgs()
        {
            Dispose(false);
        }

        private bool disposed;

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="CreateDesignerObjectEventArgs"/> is reclaimed by garbage collection.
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
