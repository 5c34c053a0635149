/*
 * Wraps the native rich-text editor object of a ListLabel core as a Windows Forms control.
 * ParentComponent must be set before the window handle exists. When the handle is created, the
 * control creates the native object and registers itself as its event sink. It then pushes any
 * content buffered so far and starts editing in its own window. Text, selection and actions pass
 * straight to the core using _handle, while selection ranges go through rich-edit messages to the
 * inner control's window. Native callbacks arriving through ILlRtfEventSink are turned into the
 * usual Windows Forms key, text and selection events, and Dispose detaches the sink before
 * deleting the native object.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Security.Permissions;
using System.ComponentModel;
using System.Drawing;

namespace evrilix.ListLabel23 {
    /// <summary>                                                    
    /// A rich text editing control encapsulating the Windows control.
    /// </summary>
    [Description("A rich text editing control encapsulating the Windows control.")]
    [DesignTimeVisible(true)]
    [ToolboxBitmap(typeof(resfinder), "evrilix.ListLabel23.ListLabel.bmp")]
    [ToolboxItem(true)]
    [ComVisible(true)]
    [CLSCompliant(true)]
    [DefaultBindingProperty("")]
    public class ListLabelRTFControl : Control, ILlRtfEventSink {
        #region Construction

        ListLabel _parentComponent;
        IntPtr _handle;
        LlRTFTextMode _textMode;
        LlRTFContentMode _contentMode;
        bool _initializing;
        /// <summary>
        /// Holds text assigned to Content before the native object exists, or at design time. It is
        /// replayed in Handle_Created.
        /// </summary>
        string _bufferedContent;

        void Init() {
            // While this flag is true, Content writes go to _bufferedContent instead of the native
            // object, which has not been created yet.
            this._initializing = true;
            this._textMode = LlRTFTextMode.RTF;
            this._contentMode = LlRTFContentMode.Raw;
            this._bufferedContent = "";

            // The native editor is created only after the window exists, because LlRTFEditObject
            // needs this.Handle as its host window.
            this.HandleCreated += new EventHandler(Handle_Created);
        }

        public ListLabelRTFControl(IContainer container) {
            Init();
            // Adding to the container lets the designer's component tracking dispose this control
            // along with the form.
            container.Add(this);
        }

        public ListLabelRTFControl() {
            Init();
        }

#endregion


#region Native Handle acessors

        /// <summary>
        /// Cached window of the inner rich-edit control, looked up on first use through
        /// RtfControlHandle.
        /// </summary>
        IntPtr _rtfControlHandle = IntPtr.Zero;
        public IntPtr ObjectInstance {
            get {
                return _handle;
            }
        }

#endregion

        protected override void Dispose(bool disposing) {
            if (_handle != IntPtr.Zero) {
                // The sink is detached before the object is deleted. _handle is then zeroed so
                // that a second Dispose skips this block.
                _parentComponent.Core.LlRTFEditorSetEventSink(this._handle, IntPtr.Zero);
                _parentComponent.Core.LlRTFDeleteObject(_handle);
                _handle = IntPtr.Zero;
            }

            base.Dispose(disposing);
        }


        private void Handle_Created(object sender, EventArgs e) {
            if (_parentComponent != null) {
                this._initializing = false;

                // The native object is created before Content is replayed, since the Content
                // setter writes to _handle.
                this._handle = this._parentComponent.Core.LlRTFCreateObject();
                // GetIUnknownForObject adds a reference to the COM interface. The pointer is
                // released once the sink is registered.
                IntPtr pInterface = Marshal.GetIUnknownForObject(this);
                _parentComponent.Core.LlRTFEditorSetEventSink(_handle, pInterface);
                Marshal.Release(pInterface);

                // _initializing is already false, so outside design mode this sends the buffered
                // text to the native editor. In design mode it is buffered again.
                this.Content = _bufferedContent;

                if (this.DesignMode) {
                    try {
                        // At design time int.MaxValue is passed as the prohibited action, and
                        // editing is attempted inside a catch because it can fail in the designer.
                        _parentComponent.Core.LlRTFEditorProhibitAction(_handle, int.MaxValue);
                        _parentComponent.Core.LlRTFEditObject(_handle, this.Handle, IntPtr.Zero, _parentComponent.AutoProjectType, false);
                    } catch {
                        //when in design mode, it is possible that ImperativeMode.Imperative which would be required 
                        //by LlRTFEditObject is not present and would throw an exception then
                    }
                } else {
                    // When the workspace lists prohibited functions, an empty-string call comes
                    // first and is followed by one call per listed function.
                    if (_parentComponent.DesignerWorkspace.ProhibitedFunctions.Count != 0) {
                        _parentComponent.Core.LlDesignerProhibitFunction(string.Empty);
                        foreach (string func in _parentComponent.DesignerWorkspace.ProhibitedFunctions) {
                            _parentComponent.Core.LlDesignerProhibitFunction(func);
                        }
                    }
                    _parentComponent.Core.LlRTFEditObject(_handle, this.Handle, IntPtr.Zero, _parentComponent.AutoProjectType, false);
                }
            } else {
                // Without a ListLabel parent the control works only at design time. At runtime,
                // creating the handle throws.
                if (!DesignMode)
                    throw new NoParentComponentException("ListLabelRTFControl needs ParentComponent of type ListLabel.");
            }

        }

        protected override CreateParams CreateParams {
            [SecurityPermissionAttribute(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
            get {
                CreateParams cp = base.CreateParams;
                cp.Style |= 0x02000000; //WS_CLIPCHILDREN
                return cp;
            }
        }


        [Browsable(true)]
        [Description("Parent component for the editor.")]
        public ListLabel ParentComponent {
            get {
                return _parentComponent;
            }
            set {
                _parentComponent = value;
                if (_parentComponent != null) {
                    // Registers the control with the parent's child list. Setting null clears the
                    // reference but does not unregister the control.
                    _parentComponent.AddToChildList(this);
                }
            }
        }

        [Browsable(true)]
        [Description("Text mode for content property. Set to Plain for Plain text, RTF otherwise.")]
        [DefaultValue(LlRTFTextMode.RTF)]
        public LlRTFTextMode TextMode {
            get {
                return _textMode;
            }
            set {
                _textMode = value;
            }
        }

        [Browsable(true)]
        [Description("Content mode for the content property.")]
        [DefaultValue(LlRTFContentMode.Raw)]
        public LlRTFContentMode ContentMode {
            get {
                return _contentMode;
            }
            set {
                _contentMode = value;
            }
        }


        [Browsable(false)]
        [Description("Text content of the control.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string Content {
            get {
                // Reads in the current TextMode and ContentMode. It needs the native object, so it
                // works only after Handle_Created has run.
                return _parentComponent.Core.LlRTFGetText(_handle, _textMode, _contentMode);
            }
            set {
                // Writes go to the native editor only after initialization and outside design
                // mode. Otherwise they are buffered for Handle_Created.
                if (!_initializing && !DesignMode)
                    _parentComponent.Core.LlRTFSetText(_handle, value);
                else
                    _bufferedContent = value;
            }
        }

        public void CopyToClipboard() {
            _parentComponent.Core.LlRTFCopyToClipboard(_handle);
        }

        public void ProhibitAction(int buttonID) {
            _parentComponent.Core.LlRTFEditorProhibitAction(_handle, buttonID);
        }

        public void InvokeAction(int buttonID) {
            _parentComponent.Core.LlRTFEditorInvokeAction(_handle, buttonID);
        }

        public void ProhibitAction(LlRTFEditorAction action) {
            _parentComponent.Core.LlRTFEditorProhibitAction(_handle, (int)action);
        }

        public void InvokeAction(LlRTFEditorAction action) {
            _parentComponent.Core.LlRTFEditorInvokeAction(_handle, (int)action);
        }

        public event EventHandler<EventArgs> SelectionChanged;

        #region ILlRtfEventSink Member

        void ILlRtfEventSink.OnContentsChanged() {
            this.OnTextChanged(new EventArgs());
        }

        #endregion

        /// <summary>
        /// The low byte is the key code, and three high bits add modifiers. For example 0x800041
        /// gives key 0x41 plus Control, and 0x080041 gives the same key plus Shift.
        /// </summary>
        private static Keys MapKeyCodeToKeys(int keyCode) {
            // Map keycode to Keys enum
            Keys result = (Keys)(keyCode & 0xFF);

            if ((keyCode & 0x800000) != 0)
                result |= Keys.Control;
            if ((keyCode & 0x080000) != 0)
                result |= Keys.Shift;
            if ((keyCode & 0x08000000) != 0)
                result |= Keys.Alt;

            return result;
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        [DefaultValue("")]
        public string SelectedText {
            get {
                if (_parentComponent == null)
                    return string.Empty;

                // Builds the flags from the modes, plus 0x4. A Plain, Raw selection passes 0x1 |
                // 0x2 | 0x4 = 0x7, and an RTF, Formatted selection passes only 0x4.
                return _parentComponent.Core.LlRTFGetText(_handle,
                    (this.TextMode == LlRTFTextMode.Plain ? 0x1 : 0x0)
                   | (this.ContentMode == LlRTFContentMode.Raw ? 0x2 : 0x0)
                   | 0x4);
            }
            set {
                if (_parentComponent == null)
                    return;

                // Passes flag 4, the same bit the getter always adds, so reads and writes both act
                // on the current selection.
                _parentComponent.Core.LlRTFSetText(_handle, value, 4);
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IntPtr RtfControlHandle {
            get {
                // Looked up once and cached. Later calls reuse the stored window handle without
                // asking the core again.
                if (_rtfControlHandle == IntPtr.Zero)
                    _rtfControlHandle = (IntPtr)_parentComponent.Core.LlRTFEditorGetRTFControlHandle(_handle);
                return _rtfControlHandle;
            }
        }

        CHARRANGE? CurrentSelection {
            get {
                CHARRANGE charRange = new CHARRANGE();
                IntPtr charRangePtr = IntPtr.Zero;

                try {
                    // The CHARRANGE is copied into unmanaged memory so EM_EXGETSEL can fill it. It
                    // is read back afterwards, and the memory is freed in finally.
                    charRangePtr = Marshal.AllocHGlobal(Marshal.SizeOf(charRange));
                    Marshal.StructureToPtr(charRange, charRangePtr, true);

                    NativeMethods.SendMessage(RtfControlHandle, NativeMethods.EM_EXGETSEL, IntPtr.Zero, charRangePtr);

                    charRange = (CHARRANGE)Marshal.PtrToStructure(charRangePtr, typeof(CHARRANGE));
                    return charRange;
                } finally {
                    Marshal.FreeHGlobal(charRangePtr);
                }
            }
            set {
                // Assigning null does nothing. A value is marshalled and sent with EM_EXSETSEL.
                if (value.HasValue) {
                    CHARRANGE charRange = value.Value;
                    IntPtr charRangePtr = IntPtr.Zero;

                    try {
                        charRangePtr = Marshal.AllocHGlobal(Marshal.SizeOf(charRange));
                        Marshal.StructureToPtr(charRange, charRangePtr, true);

                        NativeMethods.SendMessage(RtfControlHandle, NativeMethods.EM_EXSETSEL, IntPtr.Zero, charRangePtr);
                    } finally {
                        Marshal.FreeHGlobal(charRangePtr);
                    }
                }
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int SelectionStart {
            get {
                CHARRANGE? charRange = CurrentSelection;
                if (charRange.HasValue)
                    return charRange.Value.cpMin;
                return -1;
            }
            set {
                CHARRANGE? charRange = CurrentSelection;
                if (charRange.HasValue) {
                    // Keeps the selection length. A selection of 10..15 moved to start 20 becomes
                    // 20..25.
                    int length = charRange.Value.cpMax - charRange.Value.cpMin;
                    CHARRANGE range = new CHARRANGE();
                    range.cpMin = value;
                    range.cpMax = value + length;
                    CurrentSelection = range;
                }
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) ]
        public int SelectionLength {
            get {
                CHARRANGE? charRange = CurrentSelection;
                if (charRange.HasValue)
                    return charRange.Value.cpMax - charRange.Value.cpMin;
                return -1;
            }
            set {
                CHARRANGE? charRange = CurrentSelection;
                if (charRange.HasValue) {
                    CHARRANGE range = new CHARRANGE();
                    range.cpMin = charRange.Value.cpMin;
                    // Keeps the start. With a selection starting at 10, a length of 3 selects
                    // 10..13.
                    range.cpMax = charRange.Value.cpMin + value;
                    CurrentSelection = range;
                }
            }
        }

        protected override void OnPaint(PaintEventArgs e) {
            // At design time no native editor is drawn, so a white box with a label marks where
            // the control sits.
            if (this.DesignMode) {
                e.Graphics.FillRectangle(Brushes.White, ClientRectangle);
                using (Font font = new Font("Arial", 12)) {
                    e.Graphics.DrawString("RTF Control (Design Mode)",
                        font, Brushes.Black, new PointF(ClientRectangle.Left + 5, ClientRectangle.Top + 5));
                }
            } else
                base.OnPaint(e);
        }

        #region ILlRtfEventSink Member


        /// <summary>
        /// Raised without the native type, min or max values. Handlers read SelectionStart and
        /// SelectionLength instead.
        /// </summary>
        void ILlRtfEventSink.OnSelectionChanged(int type, int min, int max) {
            if (SelectionChanged != null)
                SelectionChanged(this, new EventArgs());
        }

        bool ILlRtfEventSink.OnKeyDown(int keyCode, int lParam) {
            KeyEventArgs e = new KeyEventArgs(MapKeyCodeToKeys(keyCode));
            this.OnKeyDown(e);
            // Returning SuppressKeyPress tells the native editor whether a managed handler has
            // consumed the key.
            return e.SuppressKeyPress;
        }

        bool ILlRtfEventSink.OnKeyUp(int keyCode, int lParam) {
            KeyEventArgs e = new KeyEventArgs(MapKeyCodeToKeys(keyCode));
            this.OnKeyUp(e);
            return e.SuppressKeyPress;
        }

        bool ILlRtfEventSink.OnChar(int character, int lParam) {
            KeyPressEventArgs e = new KeyPressEventArgs((char)character);
            this.OnKeyPress(e);
            // Handled from the KeyPress handlers decides whether the native editor drops the
            // character.
            return e.Handled;
        }

        bool ILlRtfEventSink.OnDialogKey(bool down, int keyCode, int lParam) {
            // Dialog keys are never claimed here and are left to the native editor.
            return false;
        }

        #endregion
    }
}
