/*
 * Holds one LlButtonState per toolbar button of a ListLabelPreviewControl, shown as an expandable
 * object in the property grid. Each setter stores the new state and then has the owning control
 * rebuild its toolbar through RefreshToolbar, so a change shows at once. Nothing is cached between
 * calls, and no setter compares the new value with the old one.
 */
using System.ComponentModel;
#pragma warning disable


namespace evrilix.ListLabel23 {
    /// <summary>
    /// ExpandableObjectConverter lets the designer show the nested button states as child rows
    /// under the parent control's property.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class ListLabelPreviewButtons {
        /// <summary>
        /// Every state starts as Default. The parent is stored without a check, and each setter
        /// calls into it, so a usable instance needs a non-null parent.
        /// </summary>
        public ListLabelPreviewButtons(ListLabelPreviewControl parent) {
            this.m_Parent = parent;
            this.m_SearchOptions = LlButtonState.Default;
            this.m_PrintToFax = LlButtonState.Default;
            this.m_PrintAllPages = LlButtonState.Default;
            this.m_GotoFirst = LlButtonState.Default;
            this.m_SendTo = LlButtonState.Default;
            this.m_PrintCurrentPage = LlButtonState.Default;
            this.m_GotoPrev = LlButtonState.Default;
            this.m_GotoLast = LlButtonState.Default;
            this.m_Exit = LlButtonState.Default;
            this.m_SaveAs = LlButtonState.Default;
            this.m_GotoNext = LlButtonState.Default;
            this.m_SearchNext = LlButtonState.Default;
            this.m_ZoomTimes2 = LlButtonState.Default;
            this.m_ZoomRevert = LlButtonState.Default;
            this.m_SearchStart = LlButtonState.Default;
            this.m_ZoomReset = LlButtonState.Default;
            this.m_SearchText = LlButtonState.Default;
            this.m_PageRange = LlButtonState.Default;
            this.m_ZoomCombo = LlButtonState.Default;
            this.m_SlideshowMode = LlButtonState.Default;
            this._previousFile = LlButtonState.Default;
            this._nextFile = LlButtonState.Default;
            this._mouseModeZoom = LlButtonState.Default;
            this._mouseModeMove = LlButtonState.Default;
        }

        #region Properties

        /// <summary>
        /// Each setter below follows the same pattern: store the value, then refresh. Assigning the
        /// current value again still triggers a full toolbar refresh.
        /// </summary>
        public LlButtonState SearchOptions {
            get {
                return this.m_SearchOptions;
            }
            set {
                this.m_SearchOptions = value;
                // The refresh runs on every assignment, so changing several buttons in a row
                // rebuilds the toolbar once per property.
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState PrintToFax {
            get {
                return this.m_PrintToFax;
            }
            set {
                this.m_PrintToFax = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState PrintAllPages {
            get {
                return this.m_PrintAllPages;
            }
            set {
                this.m_PrintAllPages = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState GotoFirst {
            get {
                return this.m_GotoFirst;
            }
            set {
                this.m_GotoFirst = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState SendTo {
            get {
                return this.m_SendTo;
            }
            set {
                this.m_SendTo = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        /// <summary>
        /// Only the stored state changes here. Whether the button is shown or enabled is decided by
        /// the parent's RefreshToolbar when it reads these properties.
        /// </summary>
        public LlButtonState PrintCurrentPage {
            get {
                return this.m_PrintCurrentPage;
            }
            set {
                this.m_PrintCurrentPage = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState GotoPrev {
            get {
                return this.m_GotoPrev;
            }
            set {
                this.m_GotoPrev = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState GotoLast {
            get {
                return this.m_GotoLast;
            }
            set {
                this.m_GotoLast = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState Exit {
            get {
                return this.m_Exit;
            }
            set {
                this.m_Exit = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState SaveAs {
            get {
                return this.m_SaveAs;
            }
            set {
                this.m_SaveAs = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState GotoNext {
            get {
                return this.m_GotoNext;
            }
            set {
                this.m_GotoNext = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState SearchNext {
            get {
                return this.m_SearchNext;
            }
            set {
                this.m_SearchNext = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        /// <summary>
        /// Like every zoom-related state in this class, this is kept independently of the others,
        /// with no rule tying it to ZoomRevert, ZoomReset or ZoomCombo.
        /// </summary>
        public LlButtonState ZoomTimes2 {
            get {
                return this.m_ZoomTimes2;
            }
            set {
                this.m_ZoomTimes2 = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState ZoomRevert {
            get {
                return this.m_ZoomRevert;
            }
            set {
                this.m_ZoomRevert = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState SearchStart {
            get {
                return this.m_SearchStart;
            }
            set {
                this.m_SearchStart = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState ZoomReset {
            get {
                return this.m_ZoomReset;
            }
            set {
                this.m_ZoomReset = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        /// <summary>
        /// This state is stored separately from SearchStart, SearchNext and SearchOptions, and
        /// changing it refreshes the toolbar in the same way.
        /// </summary>
        public LlButtonState SearchText {
            get {
                return this.m_SearchText;
            }
            set {
                this.m_SearchText = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState PageRange {
            get {
                return this.m_PageRange;
            }
            set {
                this.m_PageRange = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState ZoomCombo {
            get {
                return this.m_ZoomCombo;
            }
            set {
                this.m_ZoomCombo = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState SlideshowMode {
            get {
                return this.m_SlideshowMode;
            }
            set {
                this.m_SlideshowMode = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        /// <summary>
        /// Backed by an underscore-named field, unlike the m_-prefixed fields above, but it behaves
        /// the same: store, then refresh.
        /// </summary>
        public LlButtonState PreviousFile {
            get {
                return this._previousFile;
            }
            set {
                this._previousFile = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState NextFile {
            get {
                return this._nextFile;
            }
            set {
                this._nextFile = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        /// <summary>
        /// The two mouse-mode states are independent fields, so setting one does not change the
        /// other.
        /// </summary>
        public LlButtonState MouseModeMove {
            get {
                return this._mouseModeMove;
            }
            set {
                this._mouseModeMove = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        public LlButtonState MouseModeZoom {
            get {
                return this._mouseModeZoom;
            }
            set {
                this._mouseModeZoom = value;
                this.m_Parent.RefreshToolbar();
            }
        }
        #endregion
        #region Fields

        /// <summary>
        /// The owning preview control, fixed at construction and used by every setter to refresh
        /// its toolbar.
        /// </summary>
        private ListLabelPreviewControl m_Parent;
        private LlButtonState m_SearchOptions;
        private LlButtonState m_PrintToFax;
        private LlButtonState m_PrintAllPages;
        private LlButtonState m_GotoFirst;
        private LlButtonState m_SendTo;
        private LlButtonState m_PrintCurrentPage;
        private LlButtonState m_GotoPrev;
        private LlButtonState m_GotoLast;
        private LlButtonState m_Exit;
        private LlButtonState m_SaveAs;
        private LlButtonState m_GotoNext;
        private LlButtonState m_SearchNext;
        private LlButtonState m_ZoomTimes2;
        private LlButtonState m_ZoomRevert;
        private LlButtonState m_SearchStart;
        private LlButtonState m_ZoomReset;
        private LlButtonState m_SearchText;
        private LlButtonState m_PageRange;
        private LlButtonState m_ZoomCombo;
        private LlButtonState m_SlideshowMode;
        private LlButtonState _previousFile;
        private LlButtonState _nextFile;
        private LlButtonState _mouseModeMove;
        private LlButtonState _mouseModeZoom;
        #endregion
    }
}
#pragma warning restore
