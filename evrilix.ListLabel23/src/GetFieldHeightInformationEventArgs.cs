using System;
using System.Drawing;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// Event arguments for the GetFieldHeightInformation event.
    /// </summary>
    public class GetFieldHeightInformationEventArgs : EventArgs, IDisposable
    {
        Rectangle _rectangle;
        Graphics _graphics;

        /// <summary>
        /// Creates a new GetFieldHeightInformationEventArgs instance.
        /// </summary>
        /// <param name="hDC">A DC.</param>
        /// <param name="rectangle">A rectangle, indicating the space available in the current field.</param>
        /// <param name="pnMinHeight">The mininal height as told by LL.</param>
        /// <param name="pnIdealHeight">The ideal height as told by LL.</param>
        /// <param name="scale">A value which indicates whether a scaling surface should be 
        /// scaled to the metrics of the hdc or not.</param>
        public GetFieldHeightInformationEventArgs(IntPtr hDC, Rectangle rectangle, int pnMinHeight, int pnIdealHeight, bool scale)
        {
            _rectangle = rectangle;
            _graphics = GDIPlusHelper.GetGraphicsFromhDC(hDC, hDC, rectangle, scale);
            MinimalHeight = pnMinHeight;
            IdealHeight = pnIdealHeight;
        }

        /// <summary>
        /// Receives and returns the minimal height of the field.
        /// </summary>
        /// <value>The minimal height.</value>
        public int MinimalHeight { get; set; }

        /// <summary>
        /// Receives and returns the ideal height for the field.
        /// </summary>
        /// <value>The ideal height.</value>
        public int IdealHeight { get; set; }

        /// <summary>
        /// Returns the space available in the field.
        /// </summary>
        /// <value>The available space.</value>
        public Rectangle AvailableSpace
        {
            get { return _rectangle; }
        }

        /// <summary>
        /// Returns the System.Drawing.Graphics structure for the field.
        /// </summary>
        /// <value>The graphics.</value>
        public System.Drawing.Graphics Graphics
        {
            get { return _graphics; }
        }

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="GetFieldHeightInformationEventArgs"/> is reclaimed by garbage collection.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~GetFieldHeightInformationEventArgs()
        {
            Dispose(false);
        }

        private bool disposed;

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="GetFieldHeightInformationEventArgs"/> is reclaimed by garbage collection.
        /// </summary>
        /// <param name="disposing">if set to <c>true</c> free all referenced objects; otherwise <c>false</c>.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing && !disposed)
            {
                _graphics.Dispose();
                disposed = true;
            }
        }
    }
}
