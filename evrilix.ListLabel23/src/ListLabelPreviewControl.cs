using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.CodeDom.Compiler;
using System.Security.Permissions;
using System.Drawing.Design;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel23
{
    // Internal helper class
    internal class LlMemoryStream : System.IO.MemoryStream
    {
        private DesignerExtensions.ILlStream _LlStream;

        /// <summary>
        /// The private constructor forces every instance to be created with an ILlStream, since
        /// Read and Write both use it.
        /// </summary>
        private LlMemoryStream() { }

        public LlMemoryStream(DesignerExtensions.ILlStream llStream)
        {
            _LlStream = llStream;
        }

        /// <summary>
        /// Seeking is reported as unsupported because data is only passed through the ILlStream in
        /// sequence. Callers must not rely on Position or Seek.
        /// </summary>
        public override bool CanSeek
        {
            get
            {
                return false;
            }
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            // An unmanaged buffer of count bytes is filled by the ILlStream. Only bytesRead bytes
            // are copied into buffer at offset, so a short read leaves the rest of buffer
            // untouched. A return value of 0 signals the end of the stream.
            IntPtr ptrToBuffer = Marshal.AllocHGlobal(count);
            int bytesRead;

            _LlStream.Read(ptrToBuffer, count, out bytesRead);

            Marshal.Copy(ptrToBuffer, buffer, offset, bytesRead);
            Marshal.FreeHGlobal(ptrToBuffer);

            return bytesRead;
        }

        public override int ReadByte()
        {
            // -1 is returned at the end of the stream, as the Stream contract requires.
            byte[] buf = new byte[1];

            if (this.Read(buf, 0, 1) > 0)
                return (int)buf[0];

            return -1;
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            // The managed bytes are copied into an unmanaged buffer because ILlStream takes a
            // native pointer. The buffer is freed once the call returns.
            IntPtr ptrToBuffer = Marshal.AllocHGlobal(count);
            Marshal.Copy(buffer, offset, ptrToBuffer, count);
            int bytesWritten;

            _LlStream.Write(ptrToBuffer, count, out bytesWritten);

            Marshal.FreeHGlobal(ptrToBuffer);
        }

        public override void WriteByte(byte value)
        {
            byte[] buf = new byte[1];
            buf[0] = value;
            this.Write(buf, 0, 1);
        }
    }

    // *** ListLabel Preview Control ***

    /// <summary>
    /// Control to embed the ListLabel preview in an application (Preview (v23) extension)
    /// </summary>
    [CLSCompliant(true)]
    [ToolboxItem(true)]
    [Description("A control that displays preview files (*.LL).")]
    [ToolboxBitmap(typeof(resfinder), "evrilix.ListLabel23.ListLabel.bmp")]
    [DesignTimeVisible(true), DesignerCategory("Component")]
    public class ListLabelPreviewControl : System.Windows.Forms.Control
    {
        /// <summary>
        /// Event arguments when the page changes
        /// </summary>
        public class PageChangedEventArgs : EventArgs
        {
            /// <summary>
            /// The index of the now displayed page
            /// </summary>
            public int NewIndex { get; set; }
        }
        /// <summary>
        /// Handler for the PageChanged event
        /// </summary>
        public delegate void PageChangedHandler(object sender, PageChangedEventArgs e);
        /// <summary>
        /// Subscribe to this event to receive notifications after the displayed page has changed
        /// </summary>
        [Description("This event is called when the viewed page changes.")]
        public event PageChangedHandler PageChanged;
        /// <summary>
        /// Zoom changed
        /// </summary>
        [Description("This event is called when the zoom is updated.")]
        public event EventHandler<EventArgs> ZoomChanged;
        /// <summary>
        /// Event arguments for toolbar events
        /// </summary>
        public class ButtonPressEventArgs : EventArgs
        {
            /// <summary>
            /// Gets or sets an identifier for the toolbar the button that is being pressed
            /// </summary>
            public int ButtonID { get; set; }
            /// <summary>
            /// Gets or sets if default processing of the event should be ignored
            /// </summary>
            public bool Ignore { get; set; }
        }
        /// <summary>
        /// Handler for the ButtonPress event
        /// </summary>
        public delegate void ButtonPressHandler(object sender, ButtonPressEventArgs e);
        /// <summary>
        /// Subscribe to this event if you want to handle toolbar events
        /// </summary>
        [Description("This event is called when a toolbar button is pressed.")]
        public event ButtonPressHandler ButtonPress;
        /// <summary>
        /// Load finished event arguments
        /// </summary>
        public class LoadFinishedEventArgs : EventArgs
        {
            /// <summary>
            /// Load finished successfully
            /// </summary>
            public bool isSuccessful;
        }
        /// <summary>
        /// Handler for the LoadFinished event
        /// </summary>
        public delegate void LoadFinishedHandler(object sender, LoadFinishedEventArgs e);
        /// <summary>
        /// Call this to be notified when the load process has finished
        /// </summary>
        [Description("This event is called when the page has finished loading.")]
        public event LoadFinishedHandler LoadFinished;
        /// <summary>
        /// Call this to be notified when the print/export has finished
        /// </summary>
        [Description("This event is called when certain actions (print, export, fax, mail) have been executed.")]
        public event EventHandler<ViewerActionResultEventArgs> ViewerActionResult;
        /// <summary>
        /// Subscribe to this event to receive notifications about the current progress percentage when printing
        /// </summary>
        [Description("This event is called when the print progress percentage has changed.")]
        public event EventHandler<ProgressEventArgs>  Progress;
        
        private bool m_bIsSlideshowMode;
        private string m_sSaveAsFilename;
        private bool m_bShowToolbar;
        private bool m_bShowThumbnails;
        private bool m_bShowUnprintableArea;
        private bool m_bAllowRbuttonUsage;
        private ListLabel attachedParent = null;
        private LlPreviewControlCloseMode m_CloseMode;
        private LlStgsysCallbackHandler m_cb;

        private ILlLogger _logger = null;
        private ILlLogger Logger
        {
            get
            {
                // An explicitly supplied logger takes precedence. Without one, the attached
                // ListLabel's logger is used, and with no parent the debug output logger is used.
                return _logger ?? (attachedParent == null ? LoggingHelper.LlCoreDebugOutputLogger : attachedParent.Logger);
            }
        }

        // Delegates to internal functions to call from additional threads
        private delegate void AttachDelegate(LlCore core, int flags);
        /// <summary>
        /// This runs on the UI thread through _attach so that Handle is read on the thread that
        /// owns the window.
        /// </summary>
        void AttachHandler(LlCore core, int flags)
        {
            core.LlAssociatePreviewControl(Handle, flags);
        }

        /// <summary>
        /// BeginInvoke followed by EndInvoke blocks the calling thread until the UI thread has run
        /// the delegate, which makes this a synchronous Invoke. Closing the wait handle releases
        /// its OS handle at once instead of leaving it for finalization. The UI thread must be
        /// pumping messages, or the caller waits indefinitely.
        /// </summary>
        private object InvokeAndClose(Delegate method, params object[] args)
        {
            var result = BeginInvoke(method, args);
            var returnValue = EndInvoke(result);
            result.AsyncWaitHandle.Close();
            return returnValue;
        }

        private LlLanguage m_Language = LlLanguage.Default;
        private string _fileName = string.Empty;        

        private delegate int SendMessageSynchronizedDelegate(int Msg, IntPtr wParam, IntPtr lParam);
        private delegate int SendMessageSynchronizedStringDelegate(int Msg, IntPtr wParam, string lParam);
        private delegate int SendMessageSynchronizedStringStringDelegate(int Msg, string wParam, string lParam);
        private delegate int SendMessageSynchronizedStringBuilderDelegate(int Msg, IntPtr wParam, StringBuilder lParam);
        private delegate int SendMessageSynchronizedStringStringBuilderDelegate(int Msg, string wParam, StringBuilder lParam);

        /// <summary>
        /// Window messages are sent from the UI thread only. From any other thread the call is
        /// marshalled through a cached delegate whose parameter types must match the boxed args in
        /// order (msg, wParam, lParam).
        /// </summary>
        private int SendMessageSynchronized(int msg, IntPtr wParam, IntPtr lParam)
        {
            if (this.InvokeRequired)
            {
                object[] args = { msg, wParam, lParam };
                return (int)InvokeAndClose(sendMessage, args);
            }
            else
            {
                return (int)NativeMethods.SendMessage(this.Handle, (uint)msg, wParam, lParam);
            }
        }

        private int SendMessageSynchronized(int msg, IntPtr wParam, string lParam)
        {
            if (this.InvokeRequired)
            {
                object[] args = { msg, wParam, lParam };
                return (int)InvokeAndClose(sendMessageString, args);
            }
            else
            {
                return (int)NativeMethods.SendMessage(this.Handle, (uint)msg, wParam, lParam);
            }
        }

        private int SendMessageSynchronized(int msg, string wParam, string lParam)
        {
            if (this.InvokeRequired)
            {
                object[] args = { msg, wParam, lParam };
                return (int)InvokeAndClose(sendMessageStringString, args);
            }
            else
            {
                return (int)NativeMethods.SendMessage(this.Handle, (uint)msg, wParam, lParam);
            }
        }

        private int SendMessageSynchronized(int msg, string wParam, StringBuilder lParam)
        {
            if (this.InvokeRequired)
            {
                object[] args = { msg, wParam, lParam };
                return (int)InvokeAndClose(sendMessageStringStringBuilder, args);
            }
            else
            {
                return (int)NativeMethods.SendMessage(this.Handle, (uint)msg, wParam, lParam);
            }
        }

        private int SendMessageSynchronizedHandler(int Msg, IntPtr wParam, IntPtr lParam)
        {
            return (int)NativeMethods.SendMessage(this.Handle, (uint)Msg, wParam, lParam);
        }

        private int SendMessageSynchronizedStringHandler(int Msg, IntPtr wParam, string lParam)
        {
            return (int)NativeMethods.SendMessage(this.Handle, (uint)Msg, wParam, lParam);
        }

        private int SendMessageSynchronizedStringStringHandler(int Msg, string wParam, string lParam)
        {
            return (int)NativeMethods.SendMessage(this.Handle, (uint)Msg, wParam, lParam);
        }

        private int SendMessageSynchronized(int msg, IntPtr wParam, StringBuilder lParam)
        {
            if (this.InvokeRequired)
            {
                object[] args = { msg, wParam, lParam };
                return (int)InvokeAndClose(sendMessageStringBuilder, args);
            }
            else
            {
                return (int)NativeMethods.SendMessage(this.Handle, (uint)msg, wParam, lParam);
            }
        }

        private int SendMessageSynchronizedStringBuilderHandler(int Msg, IntPtr wParam, StringBuilder lParam)
        {
            return (int)NativeMethods.SendMessage(this.Handle, (uint)Msg, wParam, lParam);
        }

        private int SendMessageSynchronizedStringStringBuilderHandler(int Msg, string wParam, StringBuilder lParam)
        {
            return (int)NativeMethods.SendMessage(this.Handle, (uint)Msg, wParam, lParam);
        }

        // Delegates
        private SendMessageSynchronizedDelegate sendMessage;
        private SendMessageSynchronizedStringDelegate sendMessageString;
        private SendMessageSynchronizedStringStringDelegate sendMessageStringString;
        private SendMessageSynchronizedStringBuilderDelegate sendMessageStringBuilder;
        private SendMessageSynchronizedStringStringBuilderDelegate sendMessageStringStringBuilder;
        private AttachDelegate _attach;

        // Initialization
        private void Init()
        {
            Logger.Info(LogCategory.Net, "> ListLabelPreviewControl()");

            sendMessage = SendMessageSynchronizedHandler;
            sendMessageString = SendMessageSynchronizedStringHandler;
            sendMessageStringString = SendMessageSynchronizedStringStringHandler;
            sendMessageStringBuilder = SendMessageSynchronizedStringBuilderHandler;
            sendMessageStringStringBuilder = SendMessageSynchronizedStringStringBuilderHandler;
            _attach = AttachHandler;

            // LoadLibrary does not work in medium trust so use P/Invoke
            if (LlCore.CurrentProcessType == LlCore.ProcessType.pt32Bit)
            {
                NativeMethods.LoadLibrary("cmll23xl.dll");
                NativeMethods.LoadLibrary("cmmx23.dll");
                NativeMethods.LoadLibrary("cmls23.dll");
            }
            else
            {
                NativeMethods.LoadLibrary("cxll23xl.dll");
                NativeMethods.LoadLibrary("cxmx23.dll");
                NativeMethods.LoadLibrary("cxls23.dll");
            }

            m_sSaveAsFilename = "";
            m_bShowToolbar = true;
            m_bShowThumbnails = true;
            m_bAllowRbuttonUsage = true;
            m_CloseMode = LlPreviewControlCloseMode.KeepFile;
            m_cb = GeneralLlStgsysCallback;
            // ToolbarButtons is created for this control during construction.
            // GeneralLlStgsysCallback reads it when the native toolbar queries button states.
            this.ToolbarButtons = new ListLabelPreviewButtons(this);
            // If parent component is ListLabel, the handle is created by the designer
            this.HandleCreated += Handle_Created;
            Logger.Info(LogCategory.Net, "< ListLabelPreviewControl()");
        }

        /// <summary>
        /// Construction with container
        /// </summary>
        /// <param name="container"></param>
        public ListLabelPreviewControl(System.ComponentModel.IContainer container)
        {
            this.Init();
            container.Add(this);
        }
        /// <summary>
        /// Default construction
        /// </summary>
        public ListLabelPreviewControl()
        {
            this.Init();
        }
        public ListLabelPreviewControl(ILlLogger logger)
        {
            // The logger is assigned before Init so that Init's own log lines already use it.
            _logger = logger;
            this.Init();
        }

        void Handle_Created(object sender, EventArgs e)
        {
            // The notify callback is registered before anything else is sent, so notifications
            // raised while the properties below are applied already reach the managed events. m_cb
            // is kept in a field for the life of the control because the native side holds a
            // pointer to this delegate.
            NativeMethods.SendMessage(this.Handle,
                (uint)LlPreviewMessage.PV_CONTROL_SET_NOTIFY_CALLBACK, (IntPtr)0, m_cb);
            this.FileName = this.FileName;
            // Each of these properties is assigned to itself so that its setter sends the value
            // held in its field to the newly created native window. Values set before the handle
            // existed are applied only at this point.
            this.ShowToolbar = this.ShowToolbar;
            this.ShowUnprintableArea = this.ShowUnprintableArea;
            this.ShowThumbnails = this.ShowThumbnails;
            this.BackColor = this.BackColor;
            this.RefreshToolbar();
        }

        protected override CreateParams CreateParams
        {
            [SecurityPermissionAttribute(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
            get
            {
                CreateParams cp = base.CreateParams;
                // The Control's window is created with the native viewer's class, so every message
                // sent to Handle is handled by the native preview. The class name must come from
                // the library that matches the process bitness.
                if (LlCore.CurrentProcessType == LlCore.ProcessType.pt32Bit)
                {
                    cp.ClassName = NativeMethods.LsGetViewerControlClassName32();
                }
                else
                {
                    cp.ClassName = NativeMethods.LsGetViewerControlClassName64();
                }
                return cp;
            }
        }

        #region Public Properties
        /// <summary>
        /// File to be displayed
        /// </summary>
        [Browsable(true)]
        [DefaultValue("")]
        [Description("Preview file to be displayed.")]
        public string FileName
        {
            get
            {
                // At run time the name is read back from the native window. In design mode the
                // last assigned value is returned instead, because no native calls are made there.
                if (!this.DesignMode)
                {
                    return this.GetFileName();
                }
                else
                {
                    return _fileName;
                }
            }
            set
            {
                // This control can be attached to a LL object (dispatch or print) -
                // in this case the FileName property has no effect!
                bool attachedToLlObject = attachedParent != null && !string.IsNullOrEmpty(value);
                if (!attachedToLlObject)
                {
                    _fileName = value;
                    if (!this.DesignMode)
                    // Don't call any NativeMethods while in design mode, the designer might hang
                    {
                        // ForceReadOnly and CloseMode are read only at this point, so changing
                        // them affects the next load and not the file already shown. Bit 2
                        // requests read-only and bit 4 requests deletion on close. Attach uses bit
                        // 1 for the delete request instead.
                        int flags = ForceReadOnly ? 2 : 0;
                        flags |= (m_CloseMode == LlPreviewControlCloseMode.DeleteFile) ? 4 : 0;
                        this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_OPTION, (IntPtr)(int)LlPreviewDWFlags.PV_DW_FONT_QUALITY, this.ForceReadOnly ? (IntPtr)1 : (IntPtr)0);
                        this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_LOAD_FILE, (IntPtr)flags, value);
                        // An empty name additionally asks the native side to refresh its data file
                        // after the load message.
                        if (value.Length == 0)
                        {
                            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_REFRESH_DATA_FILE, (IntPtr)0, value);
                        }
                        // The stored slideshow mode is sent again so it applies to the file that
                        // was just loaded.
                        this.SlideshowMode = this.SlideshowMode;
                        // Force repaint
                        if (this.InvokeRequired)
                        {
                            // The repaint is only queued when called off the UI thread, so the
                            // setter returns before the control has been redrawn.
                            this.BeginInvoke((MethodInvoker) delegate() { this.Refresh(); });
                        }
                        else
                        {
                            this.Refresh();
                        }
                    }
                } 
            }
        }

        internal void Attach(ListLabel parentComponent, int flags)
        {
            // The parent is replaced only when the two cores differ by native handle. If both
            // refer to the same core handle, the existing parent is kept and only re-associated. A
            // previous parent is detached first so that only one core is ever associated with this
            // window.
            if (attachedParent == null || parentComponent == null ||
                attachedParent.Core == null || parentComponent.Core == null ||
                attachedParent.Core.Handle != parentComponent.Core.Handle)
            {
                if (attachedParent != null)
                {
                    Detach();
                }
                attachedParent = parentComponent;
            }
            // Bit 1 asks the core to delete the file when the control closes. Without it the file
            // is kept.
            flags |= (m_CloseMode == LlPreviewControlCloseMode.DeleteFile) ? 1 : 0;
            if (this.InvokeRequired)
            {
                // The association must be made with Handle on the UI thread, so calls from other
                // threads go through the cached _attach delegate.
                InvokeAndClose(_attach, attachedParent.Core, flags);
            }
            else
            {
                attachedParent.Core.LlAssociatePreviewControl(Handle, flags);
            }
        }

        internal void Detach()
        {
            // Nothing is sent when the parent's core reports a handle of -1. In that case
            // attachedParent is also left as it is.
            if (attachedParent != null && attachedParent.InternalCore(false).Handle != -1)
            {
                // This causes "LL: invalid document handle" to be returned by GetLastError
                attachedParent.Core.LlAssociatePreviewControl(IntPtr.Zero, 0);
                attachedParent = null;
            }
        }

        /// <summary>
        /// Closemode
        /// </summary>
        [Browsable(true)]
        [DefaultValue(typeof(LlPreviewControlCloseMode), "KeepFile")]
        [Description("Behaviour of the control when changing the file name or exiting.")]
        public LlPreviewControlCloseMode CloseMode
        {
            get
            {
                return m_CloseMode;
            }
            set
            {
                // The value is only stored here. It takes effect at the next FileName assignment
                // or Attach.
                m_CloseMode = value;
            }
        }

        /// <summary>
        /// Language of the preview
        /// </summary>
        [Localizable(true)]
        [DefaultValue(typeof(LlLanguage), "Default")]
        [Description("Sets the language for the configuration dialogs.")]
        public LlLanguage Language
        {
            get
            {
                return m_Language;
            }
            set
            {
                m_Language = value;

                this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_OPTION,
                    (IntPtr)LlPreviewOption.PV_OP_WINDOWS_LANGUAGE, (IntPtr)(int)value);
            }
        }

        /// <summary>
        /// Default file name when using 'SaveAs' toolbar button
        /// </summary>
        [Browsable(true)]
        [DefaultValue("")]
        [Description("Default file name for 'Save As...' dialog.")]
        public string SaveAsFileName
        {
            get
            {
                if (!this.DesignMode)
                {
                    // The native side writes the name into a buffer with room for 1024 characters.
                    StringBuilder buf = new StringBuilder(1024);
                    this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_OPTION, (IntPtr)LlPreviewOption.PV_OP_SAVE_AS_NAME, buf);
                    return buf.ToString();
                }
                else
                {
                    return m_sSaveAsFilename;
                }
            }
            set
            {
                m_sSaveAsFilename = value;
                if (!this.DesignMode)
                {
                    this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_OPTION,
                        (IntPtr)LlPreviewOption.PV_OP_SAVE_AS_NAME, value);
                }
            }
        }

        /// <summary>
        /// Show unprintable area
        /// </summary>
        [Browsable(true)]
        [DefaultValue(false)]
        [Description("Show or hide the unprintable area in the control.")]
        public bool ShowUnprintableArea
        {
            get
            {
                return m_bShowUnprintableArea;
            }
            set
            {
                m_bShowUnprintableArea = value;
                if (!this.DesignMode)
                {
                    this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_OPTION,
                        (IntPtr)LlPreviewOption.PV_OP_DW_LEFT, value ? (IntPtr)1 : (IntPtr)0);
                }
            }
        }

        /// <summary>
        /// Allow right mouse button usage with LsPv23CallbackHandler
        /// </summary>
        [Browsable(true)]
        [DefaultValue(false)]
        [Description("Indicates wether right click event can be handled by program.")]
        public bool AllowRbuttonUsage
        {
            get
            {
                return m_bAllowRbuttonUsage;
            }
            set
            {
                m_bAllowRbuttonUsage = value;
                if (!this.DesignMode)
                {
                    this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_OPTION,
                        (IntPtr)LlPreviewOption.PV_OP_RBTNDOWN, value ? (IntPtr)1 : (IntPtr)0);
                }
            }
        }
        /// <summary>
        /// Standard toolbar
        /// </summary>
        [Browsable(true)]
        [DefaultValue(true)]
        [Description("Show or hide the default toolbar.")]
        public bool ShowToolbar
        {
            get
            {
                return m_bShowToolbar;
            }
            set
            {
                m_bShowToolbar = value;
                if (!this.DesignMode)
                {
                    this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_OPTION,
                        (IntPtr)LlPreviewOption.PV_OP_TOOLBAR, value ? (IntPtr)1 : (IntPtr)0);
                }
            }
        }
        /// <summary>
        /// Thumbnail bar
        /// </summary>
        [Browsable(true)]
        [DefaultValue(true)]
        [Description("Show or hide the thumbnail bar.")]
        public bool ShowThumbnails
        {
            get
            {
                return m_bShowThumbnails;
            }
            set
            {
                m_bShowThumbnails = value;
                if (!this.DesignMode)
                {
                    this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_OPTION,
                        (IntPtr)LlPreviewOption.PV_OP_POSITION_PAGELIST, value ? (IntPtr)1 : (IntPtr)0);
                }
            }
        }
        
        private static int ColorToColorref(System.Drawing.Color clr)
        {
            // This builds a Win32 COLORREF laid out as 0x00BBGGRR, and alpha is dropped. For
            // example, R=0, G=128, B=255 gives 0 + 32768 + 16711680 = 16744448 (0xFF8000).
            return clr.R + (clr.G << 8) + (clr.B << 16);
        }

        [Browsable(true)]
        [Description("Background color.")]
        public override System.Drawing.Color BackColor
        {
            get
            {
                return base.BackColor;
            }
            set
            {
                base.BackColor = value;
                if (!this.DesignMode)
                {
                    int color = ColorToColorref(value);
                    this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_OPTION,
                        (IntPtr)LlPreviewOption.PV_OP_REPORTAREA_COLOR, (IntPtr)color);
                }
            }
        }
        /// <summary>
        /// Current page number (1 based index)
        /// Be sure to not set this property during the processing of the PageChanged event (exception)
        /// </summary>
        [Browsable(false)]
        [Description("Current page.")]
        public int CurrentPage
        {
            get
            {
                return this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_CUR_PAGE, IntPtr.Zero, IntPtr.Zero);
            }
            set
            {
                if (!this.DesignMode)
                {
                    this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_CUR_PAGE, (IntPtr)value, IntPtr.Zero);
                }
            }
        }
        /// <summary>
        /// Page count (1 based index)
        /// </summary>
        [Browsable(false)]
        [Description("Total page count.")]
        public int PageCount
        {
            get
            {
                return this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_PAGE_COUNT, IntPtr.Zero, IntPtr.Zero);
            }
        }
        /// <summary>
        /// When opening a file always open as read only (e.g. to protect it when using the fax or email with wordviews,
        /// where there is no safe way to be sure when it is safe to delete the file yourself)
        /// </summary>
        [Browsable(false)]
        [Description("Always force file open as read only.")]
        public bool ForceReadOnly { get; set; }
        #endregion
        #region Public Methods
        // Cleanup
        protected override void Dispose(bool disposing)
        {
            Logger.Info(LogCategory.Net, "> ListLabelPreviewControl.Dispose()");
            // The native association is removed only on an explicit Dispose and before
            // base.Dispose destroys the window. It is never removed from the finalizer path.
            if (disposing)
            {
                Detach();
            }
            base.Dispose(disposing);
            Logger.Info(LogCategory.Net, "< ListLabelPreviewControl.Dispose()");
        }

        /// <summary>
        /// Zoom2x button
        /// </summary>
        public void ZoomTimes2()
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_BUTTON_ZOOM_X2, IntPtr.Zero, IntPtr.Zero);
        }
        /// <summary>
        /// Zoom50 button
        /// </summary>
        public void ZoomRevert()
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_BUTTON_ZOOM_50, IntPtr.Zero, IntPtr.Zero);
        }
        /// <summary>
        /// Zoom100 button
        /// </summary>
        public void ZoomReset()
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_BUTTON_ZOOM_100, IntPtr.Zero, IntPtr.Zero);
        }
        /// <summary>
        /// Slideshow transition button
        /// </summary>
        public void SelectSlideshowTransition()
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_BUTTON_SLIDE_TRANS, IntPtr.Zero, IntPtr.Zero);
        }
        /// <summary>
        /// Print current page
        /// </summary>
        /// <param name="showPrintOptions">When true a dialog is displayed for selecting printer and page options</param>
        public void PrintCurrentPage(bool showPrintOptions)
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_BUTTON_PRINT_CPAGE,
                (showPrintOptions ? (IntPtr)1 : (IntPtr)0), IntPtr.Zero);
        }
        /// <summary>
        /// Print all pages
        /// </summary>
        /// <param name="showPrintOptions">When true a dialog is displayed for selecting printer and page options</param>
        public void PrintAllPages(bool showPrintOptions)
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_BUTTON_PRINT_PAGE,
                showPrintOptions ? (IntPtr)1 : (IntPtr)0, IntPtr.Zero);
        }
        /// <summary>
        /// Go to first page
        /// </summary>
        public void GotoFirst()
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_CUR_PAGE, (IntPtr)0, IntPtr.Zero);
        }
        /// <summary>
        /// Go to last page
        /// </summary>
        public void GotoLast()
        {
            int pageCount = this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_PAGE_COUNT, IntPtr.Zero, IntPtr.Zero);
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_CUR_PAGE, (IntPtr)(pageCount - 1), IntPtr.Zero);
        }
        /// <summary>
        /// Go to next page
        /// </summary>
        public void GotoNext()
        {
            int currentPage = this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_CUR_PAGE, IntPtr.Zero, IntPtr.Zero);
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_CUR_PAGE, (IntPtr)(currentPage + 1), IntPtr.Zero);
        }
        /// <summary>
        /// Go to previous page
        /// </summary>
        public void GotoPrevious()
        {
            int currentPage = this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_CUR_PAGE, IntPtr.Zero, IntPtr.Zero);
            // The index is not lowered below 0. GotoFirst also treats 0 as the first page, and
            // GotoLast uses pageCount - 1.
            if (currentPage > 0)
            {
                this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_CUR_PAGE, (IntPtr)(currentPage - 1), IntPtr.Zero);
            }
        }
        /// <summary>
        /// Set zoom factor
        /// </summary>
        /// <param name="zoomMode">Zoom mode</param>
        /// <param name="value">If zoomMode==LL_ZOOM_PERCENT then the Zoom factor to be set as a percentage, else ignored</param>
        public void SetZoom(LlZoomMode zoomMode, double value)
        {
            // In percent mode the value is a factor capped at 30 and sent in hundredths. For
            // example, 1.5 becomes 150 and 45 becomes 3000. Convert.ToInt32 rounds halves to the
            // nearest even integer. lParam 1 marks a free value, while the predefined overload
            // sends 0.
            if (zoomMode == LlZoomMode.Percentage)
            {
                if (value > 30)
                {
                    value = 30;
                }
                value *= 100.0;
            }
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_ZOOM, (IntPtr)Convert.ToInt32(value), (IntPtr)1);
        }
        /// <summary>
        /// Set zoom factor
        /// </summary>
        /// <param name="zoomPredefined">Zoom percentage</param>
        public void SetZoom(LlZoomPredefined zoomPredefined)
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_ZOOM, (IntPtr)zoomPredefined, IntPtr.Zero);
        }
        /// <summary>
        /// Get current zoom factor
        /// </summary>
        /// <param name="zoomMode">Zoom mode</param>
        /// <returns>When zoomMode is LL_ZOOM_PERCENT: the Zoom factor is returned in percent, else the zoom mode is returned</returns>
        public double GetZoom(LlZoomMode zoomMode)
        {
            int iValue = this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_ZOOM, IntPtr.Zero, (IntPtr)zoomMode);
            // This reverses the scaling in SetZoom, so a stored 150 is returned as 1.5.
            return (zoomMode == LlZoomMode.Percentage) ? iValue / 100.0 : iValue;
        }
        /// <summary>
        /// Set an option of the preview control
        /// </summary>
        /// <param name="option">Viewer option to change (see LL_PVOP_*)</param>
        /// <param name="value">New value to set</param>
        public void SetOption(IntPtr option, IntPtr value)
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_OPTION, option, value);
        }
        /// <summary>
        /// Set an option of the preview control
        /// </summary>
        /// <param name="option">Option to set (see LLPV_OP_*)</param>
        /// <param name="value">string to be tested</param>
        public void SetOptionString(string option, string value)
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_OPTION_STRING, option, value);
        }
        /// <summary>
        /// Request an option of the preview control
        /// </summary>
        /// <param name="option">Option to request (see LLPV_OP_*)</param>
        /// <returns>Value of the requested option</returns>
        public string GetOptionString(string option)
        {
            // The first call returns the required length. The buffer is given twice that length
            // plus one, so a size of 10 yields a capacity of 21. The extra space leaves room for
            // the terminator.
            int size = this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_OPTION_STRING, option, "");
            StringBuilder sb = new StringBuilder(size * 2 + 1);
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_OPTION_STRING, option, sb);
            return sb.ToString();
        }
        /// <summary>
        /// Get the name of the file currently being displayed
        /// </summary>
        /// <returns>File name (empty string if no document loaded or control is bound to a data stream)</returns>
        private string GetFileName()
        {
            // The length is queried first and then passed back in wParam with a buffer of size * 2
            // + 1. A length of 0 gives a capacity of 1 and an empty string.
            int size = this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_FILENAME, IntPtr.Zero, IntPtr.Zero);
            StringBuilder sb = new StringBuilder(size * 2 + 1);
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_FILENAME, (IntPtr)size, sb);
            return sb.ToString();
        }

        /// <summary>
        /// Runs for every notification the native preview sends through the callback registered in
        /// Handle_Created. The return value goes back to the native side, and 0 is the default
        /// reply for every message that has no case below or no subscriber.
        /// </summary>
        private int GeneralLlStgsysCallback(short nMsg, IntPtr lParam, IntPtr lUserParam)
        {
            switch ((LlPreviewNotify)nMsg)
            {
                case LlPreviewNotify.PV_NTFY_FIRST_BUTTON:
                    // Answers the native toolbar's query for a button's initial state. Each state
                    // in ToolbarButtons is lowered by one before it is returned, so the stored
                    // values sit one above what the native side expects. A button id that is not
                    // listed falls through and gets 0.
                    switch (((IntPtr)lParam).ToInt32())
                    {
                        case (int)LlPreviewButton.PV_BUTTON_ZOOM_X2:
                            return (int)ToolbarButtons.ZoomTimes2 - 1;
                        case (int)LlPreviewButton.PV_BUTTON_ZOOM_50:
                            return (int)ToolbarButtons.ZoomRevert - 1;
                        case (int)LlPreviewButton.PV_BUTTON_PAGE_FIRST:
                            return (int)ToolbarButtons.GotoFirst - 1;
                        case (int)LlPreviewButton.PV_BUTTON_PAGE_LAST:
                            return (int)ToolbarButtons.GotoLast - 1;
                        case (int)LlPreviewButton.PV_BUTTON_PAGE_PREV:
                            return (int)ToolbarButtons.GotoPrev - 1;
                        case (int)LlPreviewButton.PV_BUTTON_PAGE_NEXT:
                            return (int)ToolbarButtons.GotoNext - 1;
                        case (int)LlPreviewButton.PV_BUTTON_ZOOM_100:
                            return (int)ToolbarButtons.ZoomReset - 1;
                        case (int)LlPreviewButton.PV_BUTTON_PRINT_CURRENTPAGE:
                            return (int)ToolbarButtons.PrintCurrentPage - 1;
                        case (int)LlPreviewButton.PV_BUTTON_PRINT_PAGERANGE:
                            return (int)ToolbarButtons.PrintAllPages - 1;
                        case (int)LlPreviewButton.PV_BUTTON_QUIT:
                            return (int)ToolbarButtons.Exit - 1;
                        case (int)LlPreviewButton.PV_BUTTON_SENDTO:
                            return (int)ToolbarButtons.SendTo - 1;
                        case (int)LlPreviewButton.PV_BUTTON_SAVE:
                            return (int)ToolbarButtons.SaveAs - 1;
                        case (int)LlPreviewButton.PV_BUTTON_PRINT_TO_FAX:
                            return (int)ToolbarButtons.PrintToFax - 1;
                        case (int)LlPreviewButton.PV_BUTTON_ZOOM_COMBO:
                            return (int)ToolbarButtons.ZoomCombo - 1;
                        case (int)LlPreviewButton.PV_BUTTON_SLIDE_MODE:
                            return (int)ToolbarButtons.SlideshowMode - 1;
                        case (int)LlPreviewButton.PV_BUTTON_PAGE_COMBO:
                            return (int)ToolbarButtons.PageRange - 1;
                        case (int)LlPreviewButton.PV_BUTTON_LAST:
                            return (int)ToolbarButtons.PreviousFile - 1;
                        case (int)LlPreviewButton.PV_BUTTON_NEXT:
                            return (int)ToolbarButtons.NextFile - 1;
                        case (int)LlPreviewButton.PV_BUTTON_SEARCH_START:
                            return (int)ToolbarButtons.SearchStart - 1;
                        case (int)LlPreviewButton.PV_BUTTON_SEARCH_NEXT:
                            return (int)ToolbarButtons.SearchNext - 1;
                        case (int)LlPreviewButton.PV_BUTTON_SEARCH_OPTION:
                            return (int)ToolbarButtons.SearchOptions - 1;
                        case (int)LlPreviewButton.PV_BUTTON_SEARCH_TEXT:
                            return (int)ToolbarButtons.SearchText - 1;
                        case (int)LlPreviewButton.PV_BUTTON_MODE_MOVE:
                            return (int)ToolbarButtons.MouseModeMove - 1;
                        case (int)LlPreviewButton.PV_BUTTON_MODE_ZOOM:
                            return (int)ToolbarButtons.MouseModeZoom - 1;
                    }
                    break;
                case LlPreviewNotify.PV_NTFY_DISPLAY_PAGE:
                    //lParam = new page index
                    if (PageChanged != null)
                    {
                        PageChangedEventArgs args = new PageChangedEventArgs();
                        args.NewIndex = ((IntPtr)lParam).ToInt32();
                        PageChanged(this, args);
                    }
                    break;
                case LlPreviewNotify.PV_NTFY_METAFILE_REPAINT:
                    //lParam = current zoom
                    if (ZoomChanged != null)
                    {
                        ZoomChanged(this, new EventArgs());
                    }
                    break;
                case LlPreviewNotify.PV_NTFY_BUTTON:
                    if (ButtonPress != null)
                    {
                        ButtonPressEventArgs args = new ButtonPressEventArgs();
                        args.Ignore = false;
                        args.ButtonID = ((IntPtr)lParam).ToInt32();
                        ButtonPress(this, args);
                        // A reply of 1 suppresses the control's own handling of the button. With
                        // no subscriber the reply is 0, so the default action always runs.
                        return args.Ignore ? 1 : 0;
                    }
                    break;
                case LlPreviewNotify.PV_NTFY_LOAD_FINISHED:
                    if (LoadFinished != null)
                    {
                        LoadFinishedEventArgs args = new LoadFinishedEventArgs();
                        args.isSuccessful = ((IntPtr)lParam).ToInt32() != 0;
                        LoadFinished(this, args);
                    }
                    break;
                case LlPreviewNotify.PV_NTFY_RESULT:
                    if (ViewerActionResult != null)
                    {
                        // lParam points to a native LsNtfyAction structure, which is copied into
                        // managed memory here. The copy is made only when someone has subscribed,
                        // so the pointer is never read otherwise.
                        LsNtfyAction results = (LsNtfyAction)Marshal.PtrToStructure(lParam, typeof(LsNtfyAction));                        
                        ViewerActionResultEventArgs args = new ViewerActionResultEventArgs(results);
                        ViewerActionResult(this, args);
                    }
                    break;
                case LlPreviewNotify.PV_NTFY_LICENSEKEY_EXPIRED:
                    return 1; // cancel, required for demo timeout
                case LlPreviewNotify.PV_NTFY_PRINT_PROGRESS:
                    if (Progress != null)
                    {
                        ProgressEventArgs args = new ProgressEventArgs((int)lParam);
                        Progress(this, args);
                    }
                    break;
                default:
                    break;
            }
            return 0;
        }
        /// <summary>
        /// Updates the toolbar user properties.
        /// </summary>
        public void RefreshToolbar()
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_UPDATE, IntPtr.Zero, IntPtr.Zero);
        }

        /// <summary>
        /// List Label preview toolbar button states
        /// </summary>
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Description("Toolbar button states.")]
        public ListLabelPreviewButtons ToolbarButtons { get; set; }

        /// <summary>
        /// Actual button state after manual toolbar updates
        /// </summary>
        /// <param name="buttonID">Button for which to request the state</param>
        /// <returns>Button state (see LP_BUTTON_STATE_*)</returns>
        public int GetActualButtonState(int buttonID)
        {
            // Without a toolbar the button is reported as disabled, and the native side is not
            // asked.
            if (this.ShowToolbar)
            {
                return this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_GET_STATEINFO, (IntPtr)buttonID, IntPtr.Zero);
            } 
            else {
                return (int) LlPvBtnState.DISABLED;
            }
        }
        /// <summary>
        /// Query if this control may be closed (e.g. the export is running)
        /// </summary>
        /// <returns>True if the control can be closed, False otherwise</returns>
        public bool CanClose()
        {
            // Only an exact reply of 1 counts as permission to close. Any other value means no.
            if (this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_CAN_CLOSE, IntPtr.Zero, IntPtr.Zero) == 1)
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// Save the current file under a new file name.
        /// </summary>
        public void SaveAs()
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SAVE_AS, IntPtr.Zero, IntPtr.Zero);
        }

        /// <summary>
        /// Save the current file under a new file name in the specified format without any user input.
        /// </summary>
        /// <param name="targetFormat">Target format in which the export format should be saved (for example "lltpdf")</param>
        public void SaveAs(string targetFormat)
        {
            // An empty wParam together with a format name saves the file without showing a dialog,
            // whereas the parameterless overload shows the dialog.
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SAVE_AS, string.Empty, targetFormat);
        }
        /// <summary>
        /// Send the current file via email or fax
        /// </summary>
        public void SendTo()
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SEND_TO, IntPtr.Zero, IntPtr.Zero);
        }
        /// <summary>
        /// Set or query if fullscreen slideshow mode is active
        /// </summary>
        public bool SlideshowMode
        {
            get
            {
                return m_bIsSlideshowMode;
            }
            set
            {
                m_bIsSlideshowMode = value; // store for the designer when setting it to true
                // Slideshow mode is turned on by sending 2 and off by sending 0.
                this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SET_SLIDE_MODE, value ? (IntPtr) 2 : (IntPtr)0, IntPtr.Zero);
            }
        }
        /// <summary>
        /// Try to find a linked page by its location
        /// </summary>
        /// <param name="searchText">Link location</param>
        /// <returns>True if the specified location was found, false otherwise</returns>
        public bool SearchLink(string searchText)
        {
            int iRet = this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SEARCH_LINK, (IntPtr)0, searchText);
            // A negative result means the link was not found. Otherwise the result is the index of
            // the page to display.
            if (iRet >= 0)
            {
                this.CurrentPage = iRet;
                return true;
            }
            return false;
        }
        /// <summary>
        /// Try to find an object
        /// </summary>
        /// <param name="searchText">Search text</param>
        /// <param name="caseSensitive">True if the search should be case sensitive</param>
        public void SearchFirst(string searchText, bool caseSensitive)
        {
            // A case-sensitive search sends no flags. Only a case-insensitive search sets
            // IGNORE_CASE.
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SEARCH_FIRST, (IntPtr)(caseSensitive ? 0 : (int)LlPreviewSearchOptions.PV_SO_IGNORE_CASE),
                searchText);
        }
        /// <summary>
        /// Continue search
        /// </summary>
        public void SearchNext()
        {
            // This continues the previous search. SEARCH_FIRST is sent again with the REPORT flag
            // and no text, so the earlier search text is reused.
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_SEARCH_FIRST, (IntPtr)(int)LlPreviewSearchOptions.PV_SO_REPORT, string.Empty);
        }
        /// <summary>
        /// Move to the next file in the FileList (so the user does not have to move the mouse to the thumbnail list), but
        /// needs a custom close mode since the FileList does not alter the FileName property
        /// </summary>
        public void MoveToNextFile()
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_NEXT_FILE, IntPtr.Zero, IntPtr.Zero);
        }
        /// <summary>
        /// Move to the previous file (see MoveToNextFile method)
        /// </summary>
        public void MoveToPreviousFile()
        {
            this.SendMessageSynchronized((int)LlPreviewMessage.PV_CONTROL_PREV_FILE, IntPtr.Zero, IntPtr.Zero);
        }

        #endregion
    }
}
