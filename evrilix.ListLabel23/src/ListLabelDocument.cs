/*
 * Replays the pages stored in a List & Label preview file through the standard .NET printing
 * pipeline, so a PrintPreviewControl or printer can show them. OnBeginPrint opens the file from
 * PreviewFilename if no PreviewFile is set, and cancels the job if that file does not exist. It
 * then places the shared _enumerator on the first page. OnQueryPageSettings copies that page's
 * orientation and paper size, and OnPrintPage draws it and advances. All three depend on
 * OnBeginPrint having run first.
 */
using System;
using System.Drawing.Printing;
using System.ComponentModel;
using System.IO;


namespace evrilix.ListLabel23 {
    /// <summary>
    /// A print document descendant that allows to display the output in .NET's PrintPreviewControl.
    /// </summary>
    [DesignerCategory("Windows Forms")]
    [Description("A print document descendant that allows to display the output in .NET's PrintPreviewControl.")]
    [DesignTimeVisible(true)]
    [ToolboxItemFilter("System.Windows.Forms", ToolboxItemFilterType.Allow)]
    [System.Drawing.ToolboxBitmap(typeof(resfinder), "evrilix.ListLabel23.ListLabel.bmp")]
    [ToolboxItem(true)]
    [DefaultProperty("PreviewFilename")]
    public class ListLabelDocument : PrintDocument, IDisposable {
        public ListLabelDocument() 
            : base() {
            
        }
        /// <summary>
        /// Stores only the name here. The file is opened when printing begins, in OnBeginPrint.
        /// </summary>
        public ListLabelDocument(string previewFilename) {
            _previewFilename = previewFilename;
        }

        /// <summary>
        /// The given PreviewFile is used as is and PreviewFilename stays null, so OnBeginPrint
        /// never checks the disk for this instance.
        /// </summary>
        public ListLabelDocument(PreviewFile previewFile) {
            this.PreviewFile = previewFile;
        }

        /// <summary>
        /// Disposes whatever PreviewFile is set, including one passed to the constructor. The
        /// finally block makes the base class dispose even if that call throws.
        /// </summary>
        protected override void Dispose(bool disposing) {
            try {
                if (this.PreviewFile != null) this.PreviewFile.Dispose();
            } finally {
                base.Dispose(disposing);
            }
        }
        /// <summary>
        /// Filename of the preview file
        /// </summary>
        [Description("Filename of the preview file")]
        public string PreviewFilename {
            get { return _previewFilename; }
            // Dropping PreviewFile makes the next OnBeginPrint reopen the preview from the new
            // name instead of printing the old file. The old object is not disposed here.
            set {
                PreviewFile = null;
                _previewFilename = value; 
            }
        }
        [Description("Filename of the preview file")]
        [Browsable(false)]
        public PreviewFile PreviewFile { get; set; }

        private string _previewFilename;
        private PreviewFileEnumerator _enumerator;


        protected override void OnBeginPrint(PrintEventArgs e) {
            if (PreviewFile == null) {
                // A null or empty PreviewFilename fails this check just as a missing file does, so
                // the print is cancelled instead of throwing.
                if (File.Exists(PreviewFilename))
                    PreviewFile = new PreviewFile(PreviewFilename, true);
                else {
                    e.Cancel = true;
                    return;
                }
            }
            // MoveNext places the enumerator on the first page, which OnQueryPageSettings reads
            // through Current before any page is drawn.
            _enumerator = (PreviewFileEnumerator)PreviewFile.GetEnumerator();
            _enumerator.MoveNext();
            base.OnBeginPrint(e);
        }

        protected override void OnQueryPageSettings(QueryPageSettingsEventArgs e) {
            // Runs before each page is printed, so each page can keep its own orientation and
            // paper size.
            e.PageSettings.Landscape = _enumerator.Current.PageSettings.Landscape;
            e.PageSettings.PaperSize = _enumerator.Current.PageSettings.PaperSize;
            base.OnQueryPageSettings(e);
        }

        protected override void OnPrintPage(PrintPageEventArgs e) {
            _enumerator.Current.Draw(e.Graphics);
            // The next page is fetched right after drawing. With three pages, the third call draws
            // page 3, MoveNext returns false and the job ends.
            e.HasMorePages = _enumerator.MoveNext();
            base.OnPrintPage(e);
        }
    }
}
