using System;
using System.Collections.Generic;
using System.Drawing;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// Event arguments for the DrawDesignerObject event.
    /// </summary>
    public class DrawDesignerObjectEventArgs : EventArgs, IDisposable
    {
        private Graphics _Graphics;
        private Rectangle _ClipRectangle;
        private bool _printFinished;
        private bool _isDesignMode;

        /// <summary>
        /// Creates a new DrawDesignerObjectEventArgs instance.
        /// </summary>
        /// <param name="hDC">A DC.</param>
        /// <param name="refhDC">A printer DC.</param>
        /// <param name="clipRectangle">The clip rectangle which defines the drawing area.</param>
        /// <param name="printFinished">A value which indicates whether the field has been fully printed or not.</param>
        /// <param name="isDesignMode">A value which indicates whether we're in design mode or not.</param>
        /// <param name="scale">A value which indicates whether a scaling surface should be 
        /// scaled to the metrics of the hdc or not.</param>
        /// <remarks>Normally, you should not instantiate this class yourself; it is
        /// used by the DrawDesignerObject event.</remarks>
        public DrawDesignerObjectEventArgs(IntPtr hDC, IntPtr refhDC, Rectangle clipRectangle, bool printFinished, bool isDesignMode, bool scale)
        {
            this._ClipRectangle = clipRectangle;
            this._Graphics = GDIPlusHelper.GetGraphicsFromhDC(hDC, refhDC, clipRectangle, scale);
            this._printFinished = printFinished;
            this._isDesignMode = isDesignMode;
        }

        #region IDisposable Members

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="DrawDesignerObjectEventArgs"/> is reclaimed by garbage collection.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~DrawDesignerObjectEventArgs()
        {
            Dispose(false);
        }

        private bool disposed;

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="DrawDesignerObjectEventArgs"/> is reclaimed by garbage collection.
        /// </summary>
        /// <param name="disposing">if set to <c>true</c> free all referenced objects; otherwise <c>false</c>.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing && !disposed)
            {
                _Graphics.Dispose();
                disposed = true;
            }
        }

        #endregion

        /// <summary>
        /// Gets a Graphics instance associated with the hdc.
        /// </summary>
        /// <value>The graphics.</value>
        public Graphics Graphics
        {
            get { return _Graphics; }
        }

        /// <summary>
        /// Gets or sets the clip rectangle that defines the drawing area.
        /// </summary>
        /// <value>The clip rectangle.</value>
        /// <remarks>
        /// List &amp; Label retrieves this rectangle.
        /// Usually, you should try to set this rectangle so it bounds
        /// only what you actually draw. This rectangle gets invalidated
        /// by List &amp; Label, so setting this field to a smaller area leaves
        /// more space for other fields.
        /// </remarks>
        public Rectangle ClipRectangle
        {
            get { return _ClipRectangle; }
            set { _ClipRectangle = value; }
        }

        /// <summary>
        /// Gets or sets a value which indicates whether the field has been fully printed or not.
        /// </summary>
        /// <value><c>true</c> if [print finished]; otherwise, <c>false</c>.</value>
        public bool PrintFinished
        {
            get { return _printFinished; }
            set { _printFinished = value; }
        }

        /// <summary>
        /// Gets a value indicating whether we're in design mode or not.
        /// </summary>
        /// <value><c>true</c> if this instance is design mode; otherwise, <c>false</c>.</value>
        public bool IsDesignMode
        {
            get { return _isDesignMode; }
        }
    }
}
