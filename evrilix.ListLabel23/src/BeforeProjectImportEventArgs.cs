/*
 * Event data built from a LlNtfyHostImport notification. The designer window handle and the LCID
 * are copied at construction and stay read-only, while the import file path and the cancel flag
 * are left for handlers to set.
 */
using System;
using System.ComponentModel;

namespace evrilix.ListLabel23
{
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public class BeforeProjectImportEventArgs : EventArgs
    {
        public IntPtr DesignerWindowHandle { get; private set; }  
        public int LanguageLCID { get; private set; }
        public string FilepathForImport { get; set; }
        public bool CancelImport { get; set; }
       
        internal BeforeProjectImportEventArgs(LlNtfyHostImport args)
        {
            DesignerWindowHandle = args.HwndParent;
            LanguageLCID = args.LCID;
        }
    }     
}
