using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;
using System.Windows.Forms;
using System.Reflection;
using System.Diagnostics;
using evrilix.ListLabel23.DesignerExtensions;
using System.Runtime.Serialization.Formatters.Binary;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// This object represents a custom designer object to be used in List &amp; Label
    /// </summary>
    [CLSCompliant(true)]
    [ComVisible(true)]
    [DefaultProperty("ObjectName")]
    [DefaultEvent("DrawDesignerObject")]
    [ToolboxItem(false)]
    [ToolboxBitmap(typeof(resfinder), "evrilix.ListLabel23.ListLabel.bmp")]
    [DesignTimeVisible(true)]
    [DebuggerDisplay("Custom List & Label Object ( {ObjectName} )")]
    public class DesignerObject : System.ComponentModel.Component, IDesignerObject, IPropertyEnumeration
    {
        /// <summary>
        /// HRESULT E_FAIL.
        /// </summary>
        private const int E_FAIL = unchecked((int)0x80004005);

        /// <summary>
        /// HRESULT E_NOTIMPL.
        /// </summary>
        private const int E_NOTIMPL = unchecked((int)0x80004001);

        /// <summary>
        /// Option value signalling the end of the initialization.
        /// </summary>
        private const int InitializationFinishedOption = 100;

        #region DesignerObject implementation
        /// <overloads>
        /// Initializes a new instance of the <see cref="DesignerObject" /> class.
        /// </overloads>
        /// <summary>
        /// Initializes a new instance of the <see cref="DesignerObject" /> class with default values.
        /// </summary>
        public DesignerObject() : base()
        {
            Font = new Font(FontFamily.GenericSansSerif, 12, GraphicsUnit.Point);

            AllowPageBreak = false;
            PrintFinished = false;
            SupportsContentDialog = true;
            DesignerProperties = new DesignerPropertyCollection(this);
        }

        /// <summary>
        /// Gets or sets the List &amp; Label job's handle.
        /// </summary>
        /// <value>The List &amp; Label job's handle.</value>
        protected int JobHandle { get; set; }

        public bool SupportsContentDialog { get; set; }
        #endregion

        #region Dispose
        private bool disposed;

        /// <summary>
        /// Releases unmanaged resources and performs other cleanup operations before the
        /// <see cref="DesignerObject"/> is reclaimed by garbage collection.
        /// </summary>
        /// <param name="disposing">if set to <c>true</c> free all referenced objects; otherwise <c>false</c>.</param>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                    DisposeAllClonesForCurrentThread();
                base.Dispose(disposing);
                disposed = true;
            }
        }
        #endregion

        #region ReportProject related

        /// <summary>
        /// Gets the unit system which is currently used for this List &amp; Label object.
        /// </summary>
        /// <value>The unit system which is currently used for this List &amp; Label object.</value>
        [Browsable(false)]
        public LlUnits UnitSystem
        {
            get { return (LlUnits)LlCore.LlGetOption(JobHandle, (int)LlOption.Units); }
        }

        #endregion

        #region IDesignerObject implementation

        int IDesignerObject.SetLLJob(int hLLJob, int pLLBase)
        {
            JobHandle = hLLJob;
            return 0;
        }

        int IDesignerObject.GetName(out string pbsName)
        {
            if (string.IsNullOrEmpty(this.ObjectName))
                throw new ListLabelException("ObjectName property can't be null nor empty");
            pbsName = this.ObjectName;
            return 0;
        }

        int IDesignerObject.GetDescr(out string pbsDescr)
        {
            if (string.IsNullOrEmpty(this.Description))
                throw new ListLabelException("Description property can't be null nor empty");
            pbsDescr = this.Description;
            return 0;
        }

        int IDesignerObject.GetIcon(out IntPtr phIcon)
        {
            if (this.Icon == null)
                throw new ListLabelException("Icon property can't be null");
            phIcon = this.Icon.Handle;
            return 0;
        }

        int IDesignerObject.IsProjectSupported(int nProjType, out bool pbSupported)
        {
            pbSupported = true;
            return 0;
        }

        /// <summary>
        /// Printer DC.
        /// </summary>
        private IntPtr _refhDC;

        int IDesignerObject.SetOption(int nOption, int nValue)
        {
            switch ((LlxObjectOptions)nOption)
            {
                case LlxObjectOptions.PrinterDC:
                    _refhDC = (IntPtr)nValue;
                    break;
                case LlxObjectOptions.Placement:
                    IsInTableCell = (nValue == 1);
                    break;
                case LlxObjectOptions.PageIsOutOfPrintingRange:
                    PageIsOutOfPrintingRange = (nValue == 1);
                    break;
                case (LlxObjectOptions)InitializationFinishedOption:
                    OnInitializationFinished();
                    break;
            }
            return 0;
        }

        int IDesignerObject.GetOption(int nOption, out IntPtr pnValue)
        {
            switch (nOption)
            {
                case (int)LlxObjectOptions.UsableInCell:
                case (int)LlxObjectOptions.UsableAsObject:
                case (int)LlxObjectOptions.UsableInStaticCell:
                    pnValue = (IntPtr)1;
                    break;
                case 18:
                    if (this.AllowPageBreak)
                        pnValue = (IntPtr)1;
                    else
                        pnValue = (IntPtr)0;
                    break;
                case (int)LlxObjectOptions.ChangesDC:
                    pnValue = (IntPtr)1;
                    break;
                case (int)LlxObjectOptions.WantsExportFormat:
                    pnValue = (IntPtr)0;
                    break;
                case (int)LlxObjectOptions.HasNoDialog:
                    pnValue = SupportsContentDialog ? (IntPtr)0 : (IntPtr)1;
                    break;
                case 35:
                    pnValue = (IntPtr)10000;
                    break;
                case 38:
                    pnValue = this.SmallRibbonImage != null ? new Bitmap(this.SmallRibbonImage).GetHbitmap() : IntPtr.Zero;
                    break;
                case 39:
                    pnValue = this.LargeRibbonImage != null ? new Bitmap(this.LargeRibbonImage).GetHbitmap() : IntPtr.Zero;
                    break;
                case 19:
                    pnValue = (IntPtr)1;
                    break;
                default:
                    pnValue = (IntPtr)0;
                    break;
            }
            return 0;
        }

        /// <summary>
        /// Gets the export format.
        /// </summary>
        /// <value>The export format.</value>
        public string ExportFormat { get; private set; }

        /// <summary>
        /// Gets a value indicating whether page is out of printing range.
        /// </summary>
        /// <value><c>true</c> if page is out of printing range; otherwise, <c>false</c>.</value>
        public bool PageIsOutOfPrintingRange { get; private set; }

        /// <summary>
        /// Occurs when set option string is requested.
        /// </summary>
        [Browsable(false)]
        public event SetOptionStringHandler SetOptionString;

        /// <summary>
        /// Raises the <see cref="SetOptionString"/> event.
        /// </summary>
        /// <param name="e">The <see cref="SetOptionStringEventArgs"/> instance containing the event data.</param>
        protected virtual void OnSetOptionString(SetOptionStringEventArgs e)
        {
            if (SetOptionString != null)
                SetOptionString(this, e);
        }

        int IDesignerObject.SetOptionString(string sOption, string sText)
        {
            OnSetOptionString(new SetOptionStringEventArgs(sOption, sText));
            if (sOption == "ExportFormat")
            {
                this.ExportFormat = sText;
                this.OnPrintStartDesignerObject(new EventArgs());
            }
            return 0;
        }

        int IDesignerObject.GetOptionString(string sOption, out string psText)
        {
            psText = string.Empty;
            if (sOption == "LL.MouseMove.HelpString")
                return 1;
            if (sOption == "TooltipDescr")
            {
                psText = this.TooltipDescription;
                return 0;
            }
            return E_FAIL;
        }

        int IDesignerObject.SetParameters(object pUnk)
        {
            try
            {
                ILlStream ldi = (ILlStream)pUnk;
                long length;
                ldi.Seek(0, 0/*STREAM_SEEK.STREAM_SEEK_SET*/, out length);
                using (LlMemoryStream stream = new LlMemoryStream(ldi))
                {
                    AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);

                    BinaryFormatter deserializer = new BinaryFormatter();
                    _objectProperties = (IDictionary)deserializer.Deserialize(stream);

                    AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(CurrentDomain_AssemblyResolve);
                }
            }
            catch (Exception ex)
            {
                LoggingHelper.LogExceptionDetails(ex, null);
            }
            return 0;
        }

        static Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            Assembly result = null;

            string reqAssemblyName = args.Name.Split(',')[0];

            Assembly[] assemblys = AppDomain.CurrentDomain.GetAssemblies();

            foreach (Assembly curAssembly in assemblys)
            {
                if (reqAssemblyName == curAssembly.FullName.Split(',')[0])
                {
                    result = curAssembly;
                    break;
                }
            }

            return result;
        }

        int IDesignerObject.GetParameters(object pUnk)
        {
            using (LlMemoryStream stream = new LlMemoryStream((ILlStream)pUnk))
            {
                BinaryFormatter serializer = new BinaryFormatter();
                serializer.Serialize(stream, _objectProperties);
            }
            return 0;
        }

        /// <summary>
        /// Used by <see cref="DesignerObject.GetParameters" /> and <see cref="DesignerObject.SetParameters" />.
        /// </summary>
        internal IDictionary _objectProperties = new Hashtable();

        internal void DisposeAllClonesForCurrentThread()
        {
            int threadId = Thread.CurrentThread.ManagedThreadId;
            if (!_clones.ContainsKey(threadId))
                return;

            List<DesignerObject> clones = _clones[threadId];
            while (clones.Count > 0)
            {
                DesignerObject clone = clones[0];
                clone.Dispose();
                clones.Remove(clone);
            }
            _clones.Remove(threadId);
        }

        /// <summary>
        /// Used to store Clones of this DesignerObject.
        /// This collection is flushed after cloning, so no need to
        /// Clone the created Clones.
        /// </summary>
        private Dictionary<int, List<DesignerObject>> _clones = new Dictionary<int, List<DesignerObject>>();

        int IDesignerObject.Clone([MarshalAs(UnmanagedType.IUnknown)] out object ppNewObj)
        {
            ppNewObj = this.MemberwiseClone();
            DesignerObject clone = ppNewObj as DesignerObject;
            if (clone != null)
            {
                // deep clone
                clone._objectProperties = new Hashtable();
                foreach (object key in this.ObjectProperties.Keys)
                    clone.ObjectProperties.Add(key, this.ObjectProperties[key]);

                clone.DesignerProperties = new DesignerPropertyCollection(clone);
                foreach (DesignerProperty prop in this.DesignerProperties)
                {
                    DesignerProperty newProp = prop.Clone();
                    newProp.Parent = clone;
                    clone.DesignerProperties.Add(newProp);
                }
            }


            this.OnPostCloneDesignerObject(new PostCloneDesignerObjectEventArgs(clone));

            // Make sure the clone can't clone anything
            clone._clones = new Dictionary<int, List<DesignerObject>>();

            if (_clones.ContainsKey(Thread.CurrentThread.ManagedThreadId))
                _clones[Thread.CurrentThread.ManagedThreadId].Add(clone);
            else
            {
                List<DesignerObject> clones = new List<DesignerObject>();
                clones.Add(clone);
                _clones.Add(Thread.CurrentThread.ManagedThreadId, clones);
            }
            return 0;
        }

        int IDesignerObject.FirstCreation(IntPtr hWndParent)
        {
            using (CreateDesignerObjectEventArgs e = new CreateDesignerObjectEventArgs(hWndParent))
            {
                OnCreateDesignerObject(e);

                if (!e.Created)
                    return E_FAIL;
            }
            return 0;
        }

        int IDesignerObject.GetMinDimensionsSCM(bool bForNew, ref int ptMinSize)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.Show(IntPtr hDC, ref RECT prcPaint, IntPtr hExportProfJob, IntPtr hExportProfList, int nExportVerbosity, int nDestination, bool bSelected)
        {
            if (this.PrintFinished && nDestination >= 2)
            {
                prcPaint.bottom = prcPaint.top;
                return 0;
            }

            using (DrawDesignerObjectEventArgs e = new DrawDesignerObjectEventArgs(hDC, _refhDC, (Rectangle)prcPaint,
                PrintFinished,
                nDestination < 2,
                nDestination >= 2))
            {
                OnDrawDesignerObject(e);
                this.PrintFinished = e.PrintFinished;
                prcPaint = (RECT)e.ClipRectangle;
            }
            this._varSizeKnown = false;
            return 0;
        }

        int IDesignerObject.GetTrueRect(ref RECT prc)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.GetErrorcode()
        {
            return 0;
        }

        int IDesignerObject.AllowPageBreak()
        {
            if (this.AllowPageBreak)
                return 0;
            else
                return 1;
        }

        int IDesignerObject.ResetPrintState()
        {
            EventArgs e = new EventArgs();
            OnResetPrintState(e);
            this.PrintFinished = false;
            return 0;
        }

        int IDesignerObject.ForceResetPrintState()
        {
            EventArgs e = new EventArgs();
            OnResetPrintState(e);
            this.PrintFinished = false;
            return 0;
        }

        int IDesignerObject.PrintWaiting()
        {
            if (!this.PrintFinished)
                return 0;
            else
                return 1;
        }

        int IDesignerObject.PrintUnfinished()
        {
            if (!this.PrintFinished)
                return 0;
            else
                return 1;
        }

        int IDesignerObject.PrintFinished()
        {
            if (this.PrintFinished)
                return 0;
            else
                return 1;
        }

        int IDesignerObject.PrintPastFinished()
        {
            if (this.PrintFinished)
                return 0;
            else
                return 1;
        }

        /// <summary>
        /// Used to save the IDesignerObjectNotifySink.
        /// Ensure that DesignerObject requests a redraw of it
        /// if necessary, as List &amp; Label storage will then
        /// be updated.
        /// </summary>
        private IDesignerObjectNotifySink _ntfySink;

        int IDesignerObject.SetNtfySink(object pNtfySink)
        {
            _ntfySink = (IDesignerObjectNotifySink)pNtfySink;
            return 0;
        }

        int IDesignerObject.Edit(IntPtr hWnd, PointInt ptMouse)
        {
            using (EditDesignerObjectEventArgs e = new EditDesignerObjectEventArgs(hWnd))
            {
                OnEditDesignerObject(e);
                UpdateView(e.HasChanged, true);
            }
            return 0;
        }

        int IDesignerObject.ClearEditPartInfo()
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.CanEditPart(PointInt ptMouse, IntPtr phMenu)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.EditPart(IntPtr hWnd, PointInt ptMouse, int nMenuID)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.CancelEditPart()
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.OnDragDrop(IntPtr pDataObj, int grfKeyState, PointInt p, IntPtr pdwEffect, bool bQuery)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.IsSetFontSupported(out bool pbSupported)
        {
            pbSupported = true;
            return 0;
        }

        int IDesignerObject.SetFont(IntPtr pLF, int nSize, IntPtr rgbColor)
        {
            this.Font = Font.FromLogFont(pLF);
            return 0;
        }

        int IDesignerObject.OnObject(IntPtr hDC, PointInt ptMouse)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.InObject(IntPtr hDC, PointInt ptMouse)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.CalcDistanceToFrame(IntPtr hDC, PointInt ptMouse, ref int pnDistance)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.OnMouseMove(IntPtr hDC, PointInt ptMouse, ref IntPtr phCrs)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.OnMouseLButton(IntPtr hDC, PointInt ptMouse, IntPtr hWnd)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.OnDeclareChartRow(string sActiveTable)
        {
            return E_NOTIMPL;
        }

        int IDesignerObject.CanCreateObjectFromType(int nLLType, string sVarName, [MarshalAs(UnmanagedType.LPStruct)] ref RECT prcCreate)
        {
            return E_NOTIMPL;
        }

        /// <summary>
        /// Gets whether the bounds of this designer object are variably known.
        /// 
        /// If a GetFieldHeightInformation event is raised, this may happen quite a lot of
        /// times -- to avoid that, GetFieldHeightInformation is called once only. This
        /// implies that all GetVarSizeInfo calls will need to return the same values
        /// as the non-GDI calls.
        /// </summary>
        private bool _varSizeKnown = false;

        int _lastMinHeight = 0;
        int _lastIdealHeight = 0;

        int IDesignerObject.GetVarSizeInfo(IntPtr hDC, IntPtr prcSpaceAvailable, ref int pnMinHeight, ref int pnIdealHeight)
        {
            if (!_varSizeKnown)
            {
                if (prcSpaceAvailable != IntPtr.Zero)
                {
                    RECT available = (RECT)Marshal.PtrToStructure(prcSpaceAvailable, typeof(RECT));

                    using (GetFieldHeightInformationEventArgs e = new GetFieldHeightInformationEventArgs(hDC, (Rectangle)available,
                        pnMinHeight, pnIdealHeight, LlCore.LlGetOption(JobHandle, 16) >= 2))
                    {

                        OnGetFieldHeightInformation(e);
                        pnMinHeight = e.MinimalHeight;
                        pnIdealHeight = e.IdealHeight;
                        _lastIdealHeight = e.IdealHeight;
                        _lastMinHeight = e.MinimalHeight;
                    }
                    _varSizeKnown = true;
                }
                // if prcSpaceAvailable is NULL and the minimal height is INT_MAX,
                // then DesignerObject wants to know whether there is any content or not
                // that needs to be printed - when we return pnMinHeight == 0, DesignerObject
                // doesn't stop printing on our object, otherwise it will.
                else
                    if (pnMinHeight == Int32.MaxValue)
                    {
                        if (PrintFinished)
                            pnMinHeight = 0;
                        else
                            pnMinHeight = 1;
                    }
            }
            else
            {
                pnMinHeight = _lastMinHeight;
                pnIdealHeight = _lastIdealHeight;
            }
            return 0;
        }

        #endregion

        #region Designer attributes

        /// <summary>
        /// Used to save ObjectName.
        /// </summary>
        private string _objectName = String.Empty;

        /// <summary>
        /// Gets or sets the unique name of the <see cref="DesignerObject"/>.
        /// </summary>
        /// <value>The name of the object.</value>
        [DefaultValue("")]
        [Description("Name of the designer object")]
        [Category("Designer")]
        public string ObjectName
        {
            get { return this._objectName; }
            set { this._objectName = value; }
        }

        /// <summary>
        /// Used to save Description.
        /// </summary>
        private string _description = String.Empty;

        /// <summary>
        /// Gets or sets the description of the <see cref="DesignerObject"/>.
        /// </summary>
        /// <value>The description of the object.</value>
        /// <remarks>
        /// The description is the string which is displayed in the
        /// List &amp; Label Designer at the bottom of the toolbox window.
        /// </remarks>
        [DefaultValue("")]
        [Description("Description of the designer object")]
        [Category("Designer")]
        public string Description
        {
            get { return this._description; }
            set { this._description = value; }
        }

        /// <summary>
        /// Flag which tells if this designer object has been printed completely.
        /// </summary>
        private bool PrintFinished { get; set; }

        /// <summary>
        /// Gets or sets whether this DesignerObject allows page break.
        /// </summary>
        /// <value><c>true</c> if [allow page break]; otherwise, <c>false</c>.</value>
        [DefaultValue(false)]
        [Category("Designer")]
        public bool AllowPageBreak { get; set; }

        /// <summary>
        /// Gets or sets the icon of this designer object, to be displayed in the toolbox.
        /// </summary>
        /// <value>The icon.</value>
        [DefaultValue(null)]
        [Description("Icon for the designer object (16x16 pixels)")]
        [Category("Designer")]
        public Icon Icon { get; set; }

        /// <summary>
        /// Gets or sets small image of this designer object for the Ribbon (PNG, 16x16 pixels).
        /// </summary>
        /// <value>The Ribbon image.</value>
        [DefaultValue(null)]
        [Description("Small ribbon image for the designer object (PNG with alpha, 16x16 pixels)")]
        [Category("Designer")]
        public Image SmallRibbonImage { get; set; }

        /// <summary>
        /// Gets or sets large image of this designer object for the Ribbon (PNG, 32x32 pixels).
        /// </summary>
        /// <value>The Ribbon image.</value>
        [DefaultValue(null)]
        [Description("Large ribbon image for the designer object (PNG with alpha, 32x32 pixels)")]
        [Category("Designer")]
        public Image LargeRibbonImage { get; set; }

        /// <summary>
        /// Gets or sets ribbon description.
        /// </summary>
        /// <value>The description.</value>
        [DefaultValue("")]
        [Description("Ribbon tooltip description")]
        [Category("Designer")]
        public string TooltipDescription { get; set; }

        /// <summary>
        /// Gets or sets the font of this designer object.
        /// </summary>
        /// <value>The font.</value>
        [DefaultValue(null)]
        [Description("Font for the designer object")]
        [Category("Designer")]
        public Font Font { get; set; }

        /// <summary>
        /// Gets the object properties associated with this designer object.
        /// </summary>
        /// <remarks>
        /// The <see cref="evrilix.ListLabel23.DesignerObject.ObjectProperties" /> property
        /// uses <c>BinaryFormatter</c> to serializes objects.
        /// </remarks>
        [Browsable(false)]
        public System.Collections.IDictionary ObjectProperties
        {
            get { return _objectProperties; }
        }

        /// <summary>
        /// Gets whether this designer object is in a table cell.
        /// </summary>
        [Browsable(false)]
        public bool IsInTableCell { get; private set; }

        #endregion

        #region Events

        /// <summary>
        /// Occurs when the designer object has been cloned.
        /// </summary>
        /// <remarks>Event handlers should place designer object specific data in ObjectProperties.</remarks>
        [Browsable(false)]
        public event PostCloneDesignerObjectHandler PostCloneDesignerObject;

        /// <summary>
        /// Raises the <see cref="PostCloneDesignerObject"/> event.
        /// </summary>
        /// <param name="e">The <see cref="PostCloneDesignerObjectEventArgs"/> instance containing the event data.</param>
        protected virtual void OnPostCloneDesignerObject(PostCloneDesignerObjectEventArgs e)
        {
            if (PostCloneDesignerObject != null)
                PostCloneDesignerObject(this, e);
        }

        /// <summary>
        /// Occurs when the designer object should be drawn.
        /// </summary>
        [Description("Allows to draw your custom designer object")]
        [Browsable(true)]
        public event DrawDesignerObjectHandler DrawDesignerObject;

        /// <summary>
        /// Raises the <see cref="DrawDesignerObject"/> event.
        /// </summary>
        /// <param name="e">The instance containing the event data.</param>
        protected virtual void OnDrawDesignerObject(DrawDesignerObjectEventArgs e)
        {
            if (DrawDesignerObject != null)
                DrawDesignerObject(this, e);
        }

        /// <summary>
        /// Occurs when the designer object should be edited.
        /// </summary>
        [Description("Allows to edit your custom designer object")]
        [Browsable(true)]
        public event EditDesignerObjectHandler EditDesignerObject;

        /// <summary>
        /// Raises the <see cref="EditDesignerObject"/> event.
        /// </summary>
        /// <param name="e">The <see cref="EditDesignerObjectEventArgs"/> instance containing the event data.</param>
        protected virtual void OnEditDesignerObject(EditDesignerObjectEventArgs e)
        {
            if (EditDesignerObject != null)
                EditDesignerObject(this, e);
        }

        /// <summary>
        /// Occurs when the designer object has been placed on the workspace.
        /// </summary>
        [Description("Occurs if an object is firstly placed on the workspace")]
        [Browsable(true)]
        public event CreateDesignerObjectHandler CreateDesignerObject;

        /// <summary>
        /// Raises the <see cref="CreateDesignerObject"/> event.
        /// </summary>
        /// <param name="e">The <see cref="CreateDesignerObjectEventArgs"/> instance containing the event data.</param>
        protected virtual void OnCreateDesignerObject(CreateDesignerObjectEventArgs e)
        {
            if (CreateDesignerObject != null)
                CreateDesignerObject(this, e);
        }

        /// <summary>
        /// Occurs when the designer object should reset print state.
        /// </summary>
        [Browsable(true)]
        public event ResetPrintStateDesignerObjectHandler ResetPrintState;

        /// <summary>
        /// Raises the <see cref="ResetPrintState"/> event.
        /// </summary>
        /// <param name="e">If the event contains any specific printing information, it subclasses <see cref="EventArgs"/>.</param>
        protected virtual void OnResetPrintState(EventArgs e)
        {
            if (ResetPrintState != null)
                ResetPrintState(this, e);
        }

        /// <summary>
        /// Occurs whenever information about the height of this designer object is needed.
        /// 
        /// Either the minimal or the ideal height (or both) needs to be filled out. If only one is filled out,
        /// only that one will be used.
        /// </summary>
        [Browsable(true)]
        public event GetFieldHeightInformationHandler GetFieldHeightInformation;

        /// <summary>
        /// Raises the <see cref="GetFieldHeightInformation"/> event.
        /// </summary>
        /// <param name="e">The <see cref="GetFieldHeightInformationEventArgs"/> instance containing the event data.</param>
        protected virtual void OnGetFieldHeightInformation(GetFieldHeightInformationEventArgs e)
        {
            if (GetFieldHeightInformation != null)
                GetFieldHeightInformation(this, e);
        }

        /// <summary>
        /// Occurs at the end of the designer object initialization.
        /// 
        /// This is the earliest point in time at which it is safe to communicate with List &amp; Label (i.e. retrieving values and variables etc).
        /// </summary>
        public event EventHandler<EventArgs> InitializationFinished;

        /// <summary>
        /// Raises the <see cref="InitializationFinished"/> event.
        /// </summary>
        protected virtual void OnInitializationFinished()
        {
            EventHandler<EventArgs> handler = InitializationFinished;
            if (handler != null)
                handler(this, new EventArgs());
        }

        [Browsable(false)]
        public event PrintStartDesignerObjectHandler PrintStartDesignerObject;

        protected virtual void OnPrintStartDesignerObject(EventArgs e)
        {
            if (PrintStartDesignerObject != null)
                PrintStartDesignerObject(this, e);
        }
        #endregion

        /// <summary>
        /// Updates the view of the designer interface.
        /// </summary>
        /// <param name="changed">if set to <c>true</c> the view is invalidated.</param>
        public void UpdateView(bool changed)
        {
            UpdateView(changed, false);
        }

        /// <summary>
        /// Updates the view of the designer interface.
        /// </summary>
        /// <param name="changed">if set to <c>true</c> the view is invalidated.</param>
        /// <param name="immediate">if set to <c>true</c> the view is repainted immediately.</param>
        public void UpdateView(bool changed, bool immediate)
        {
            _ntfySink.UpdateView(changed ? 2 : 0, immediate);
        }

        /// <summary>
        /// Used to store the designer properties of the DesignerObject.
        /// </summary>
        private DesignerPropertyCollection _designerProperties;

        /// <summary>
        /// Gets or sets the designer properties.
        /// </summary>
        /// <value>The designer properties.</value>
        public DesignerPropertyCollection DesignerProperties
        {
            get { return _designerProperties; }
            private set { _designerProperties = value; }
        }

        private IEnumerator<DesignerProperty> _designerPropertyEnumerator;

        int IPropertyEnumeration.Next(int size, out object property, out int count)
        {
            if (_designerPropertyEnumerator == null)
                _designerPropertyEnumerator = DesignerProperties.GetEnumerator();
            if (_designerPropertyEnumerator.MoveNext())
            {
                property = _designerPropertyEnumerator.Current;
                count = 1;
            }
            else
            {
                property = null;
                count = 0;
                _designerPropertyEnumerator.Dispose();
                _designerPropertyEnumerator = null;
            }
            return 0;
        }

        int IPropertyEnumeration.Skip(int value)
        {
            return E_NOTIMPL;
        }

        int IPropertyEnumeration.Reset()
        {
            if (_designerPropertyEnumerator != null)
                _designerPropertyEnumerator.Reset();
            return 0;
        }

        IPropertyEnumeration IPropertyEnumeration.Clone()
        {
            throw new NotSupportedException();
        }
    }
}
