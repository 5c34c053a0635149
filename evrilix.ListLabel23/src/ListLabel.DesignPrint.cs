using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.DesignerExtensions;

namespace evrilix.ListLabel23
{
    #region *** Class ListLabel ***

    public partial class ListLabel : Component, IDesignerFunctionEnumeration, IDesignerObjectEnumeration, IDisposable
    {
        /// <summary>
        /// Selects the base project type from an LlProject value. The bits above it are extra flags
        /// such as NoNameInTitle.
        /// </summary>
        private const LlProject ProjectTypeMask = (LlProject)0x0F;
        /// <summary>
        /// Base type bits 0x2 plus flag 0x8000. It is used only when Design() runs without a
        /// DataSource, so AutoProjectType is not available.
        /// </summary>
        private const LlProject DefaultDesignProjectType = (LlProject)0x8002;

        /// <summary>
        /// Raises the DrawPage event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnDrawPage(DrawPageEventArgs e)
        {
            if (this.DrawPage != null)
            {
                this.DrawPage(this, e);
            }
        }

        /// <summary>
        /// Raises the DrawObject event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnDrawObject(DrawObjectEventArgs e)
        {
            if (this.DrawObject != null)
            {
                this.DrawObject(this, e);
            }
        }

        /// <summary>
        /// Raises the HostPrinter event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnHostPrinter(HostPrinterEventArgs e)
        {
            if (this.HostPrinter != null)
            {
                this.HostPrinter(this, e);
            }
        }

        /// <summary>
        /// Raises the AutoDefineVariable event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnAutoDefineVariable(AutoDefineElementEventArgs e)
        {
            if (this.AutoDefineVariable != null)
            {
                this.AutoDefineVariable(this, e);
            }
        }

        /// <summary>
        /// Raises the AutoDefineField event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnAutoDefineField(AutoDefineElementEventArgs e)
        {
            if (this.AutoDefineField != null)
            {
                this.AutoDefineField(this, e);
            }
        }

        /// <summary>
        /// Raises the AutoDefineTable event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnAutoDefineTable(AutoDefineDataItemEventArgs e)
        {
            if (this.AutoDefineTable != null)
            {
                this.AutoDefineTable(this, e);
            }
        }

        /// <summary>
        /// Raises the AutoDefineTableRelation event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnAutoDefineTableRelation(AutoDefineDataItemEventArgs e)
        {
            if (this.AutoDefineTableRelation != null)
            {
                this.AutoDefineTableRelation(this, e);
            }
        }

        /// <summary>
        /// Raises the AutoDefineTableSortOrder event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnAutoDefineTableSortOrder(AutoDefineDataItemEventArgs e)
        {
            if (this.AutoDefineTableSortOrder != null)
            {
                this.AutoDefineTableSortOrder(this, e);
            }
        }


        /// <summary>
        /// Raises the AutoDefineNewLine event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        internal virtual void OnAutoDefineNewLine(AutoDefineNewLineEventArgs e)
        {
            if (this.AutoDefineNewLine != null)
            {
                this.AutoDefineNewLine(this, e);
            }
        }

        /// <summary>
        /// Raises the AutoDefineNewPage event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        internal virtual void OnAutoDefineNewPage(AutoDefineNewPageEventArgs e)
        {
            if (this.AutoDefineNewPage != null)
            {
                this.AutoDefineNewPage(this, e);
            }
        }

        /// <summary>
        /// Raises the SaveFilename event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnSaveFilename(SaveFilenameEventArgs e)
        {
            if (this.SaveFilename != null)
            {
                this.SaveFilename(this, e);
            }
        }

        /// <summary>
        /// Raises the NotifyProgress event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnNotifyProgress(NotifyProgressEventArgs e)
        {
            // Progress is not reported while a Designer is open.
            if (OpenDesigners == 0 && this.NotifyProgress != null)
            {
                this.NotifyProgress(this, e);
            }
        }

        /// <summary>
        /// Raises the ProjectLoaded event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnProjectLoaded(EventArgs e)
        {
            if (this.ProjectLoaded != null)
            {
                this.ProjectLoaded(this, e);
            }
        }

        /// <summary>
        /// Raises the DesignerPrintJob event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnDesignerPrintJob(DesignerPrintJobEventArgs e)
        {
            if (this.DesignerPrintJob != null)
            {
                this.DesignerPrintJob(this, e);
            }
        }

        /// <summary>
        /// Raises the DrilldownJob event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnDrilldownJob(DrilldownJobEventArgs e)
        {
            // Unlike the other events, this one is always passed to Core, even when no handler is
            // attached.
            this.Core.OnDrilldownJob(this, e);
        }

        /// <summary>
        /// Raises the HandleHyperlinkAction event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnHandleHyperlinkAction(HyperLinkClickedEventArgs e)
        {
            if (this.HandleHyperlinkAction != null)
            {
                this.HandleHyperlinkAction(this, e);
            }
        }


        /// <summary>
        /// Raises the ViewerPrint event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnViewerPrint(ViewerPrintEventArgs e)
        {
            if (this.ViewerPrint != null)
            {
                this.ViewerPrint(this, e);
            }
        }

        /// <summary>
        /// Raises the InplaceDesignerClosed event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnInplaceDesignerClosed(EventArgs e)
        {
            if (this.InplaceDesignerClosed != null)
            {
                this.InplaceDesignerClosed(this, e);
            }
        }

        /// <summary>
        /// Raises the PrintingFinished event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        internal virtual void OnPrintJobFinished(EventArgs e)
        {
            if (this.PrintingFinished != null)
            {
                this.PrintingFinished(this, e);
            }
        }

        /// <summary>
        /// Raises the TriggeredJobInUIThread event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        internal virtual void OnTriggeredJobInUIThread(TriggeredJobInUIThreadEventArgs e)
        {
            if (this.TriggeredJobInUIThread != null)
            {
                this.TriggeredJobInUIThread(this, e);
            }
        }


        /// <summary>
        /// Raises the DelayedValue event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        internal virtual void OnDelayedValue(DelayedValueEventArgs e)
        {
            if (this.DelayedValue != null)
            {
                this.DelayedValue(this, e);
            }
        }


        /// <summary>
        /// Raises the ModifyMetafile event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnModifyMetafile(ModifyMetafileEventArgs e)
        {
            if (this.ModifyMetafile != null)
            {
                this.ModifyMetafile(this, e);
            }
        }


        /// <summary>
        /// Raises the NotifyMetafilePage event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnNotifyMetafilePage(NotifyEmfPageEventArgs e)
        {
            if (this.NotifyMetafilePage != null)
            {
                this.NotifyMetafilePage(this, e);
            }
        }

        /// <summary>
        /// Raises the QueryFileNameForExportJob event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnQueryFileNameForExportJob(QueryFileNameForExportJobEventArgs e)
        {
            if (this.QueryFileNameForExportJob != null)
            {
                this.QueryFileNameForExportJob(this, e);
            }
        }

        /// <summary>
        /// Raises the ViewerActionResult event.
        /// </summary>
        ///
        /// <param name="e">Passes the arguments of this event.</param>
        protected virtual void OnViewerActionResult(ViewerActionResultEventArgs e)
        {
            if (this.ViewerActionResult != null)
            {
                this.ViewerActionResult(this, e);
            }
        }

        /// <summary>
        /// Starts the automatic Designer for the internal DataSource as DataProvider.
        /// </summary>
        public void Design()
        {
            // Without a DataSource there is no AutoProjectType to use, so the default design type
            // is used instead.
            if (this.DataSource != null)
            {
                Design(AutoProjectType);
            }
            else
            {
                Design(DefaultDesignProjectType);
            }

        }

        /// <summary>
        /// Starts the automatic Designer for the internal DataSource as DataProvider.
        /// </summary>
        /// <param name="projectType">The projectType to open.</param>
        public void Design(LlProject projectType)
        {
            if (this.DataSource != null)
            {
                if (AutoProjectStream == null)
                {
                    Design(AutoDialogTitle, projectType, AutoProjectFile, AutoShowSelectFile);
                }
                else
                {
                    Design(projectType, AutoProjectStream, this.AutoPrinterSettingsStream);
                }
            }
            else
            {
                // Without a DataSource the file select dialog is always shown, because there is no
                // project file to open.
                Design(null, projectType, String.Empty, true);
            }
        }

        /// <summary>
        /// Starts the automatic Designer for the internal DataSource as DataProvider.
        /// </summary>
        /// <param name="projectType">The project type to open.</param>
        /// <param name="projectFile">The filename to open.</param>
        public void Design(LlProject projectType, String projectFile)
        {
            if (this.DataSource != null)
            {
                Design(AutoDialogTitle, projectType, projectFile, AutoShowSelectFile);
            }
            else
            {
                // Without a DataSource an explicit project file is opened directly, with no file
                // select dialog.
                Design(null, projectType, projectFile, false);
            }
        }


        /// <summary>
        /// Starts the Designer for the internal DataSource as DataProvider.
        /// </summary>
        /// <param name="projectType">The project type to open.</param>
        /// <param name="projectStream">The stream where the report project content is stored.</param>
        public void Design(LlProject projectType, Stream projectStream)
        {
            this.Design(projectType, projectStream, null);
        }

        /// <summary>
        /// Starts the Designer for the internal DataSource as DataProvider.
        /// </summary>
        /// <param name="projectType">The project type to open.</param>
        /// <param name="projectStream">The stream where the report project content is stored.</param>
        /// <param name="printerSettingsStream">The stream where the printer settings project is stored.</param>
        public void Design(LlProject projectType, Stream projectStream, Stream printerSettingsStream)
        {
            // The stream is required, since the Designer's changes are written back into it.
            if (projectStream == null)
            {
                throw new ArgumentNullException("projectStream");
            }

            // The stream is copied to a temporary file because the Designer only opens projects by
            // file name; this file is written back into projectStream once the Designer closes.
            var projectFilename = StreamSerializationHelper.StreamToFile(projectStream, "llstream", FileExtensions.GetFileExtension(projectType, LlFileType.Project), true);
            var printerSettingsFilename = "";
            if (printerSettingsStream != null)
            {
                printerSettingsFilename = StreamSerializationHelper.StreamToFile(printerSettingsStream, projectFilename, FileExtensions.GetFileExtension(projectType, LlFileType.PrinterSettings), false);
            }

            try
            {
                Core.IsDesigningFromStream = true;

                if (this.DataSource != null)
                {
                    Design(AutoDialogTitle, projectType, projectFilename, false);
                }
                else
                {
                    Design(null, projectType, projectFilename, false);
                }
            }
            finally
            {
                // An inplace Designer returns while still open, so its temporary files must
                // outlive this call; write-back and cleanup then happen only for a modal Designer,
                // and the file names are kept for later.
                if (InplaceDesignerHandle == IntPtr.Zero)
                {
                    //Projektdatei zurückschreiben
                    StreamSerializationHelper.FileToStream(projectFilename, projectStream, false);
                    if (!String.IsNullOrEmpty(printerSettingsFilename))
                    {
                        StreamSerializationHelper.FileToStream(printerSettingsFilename, printerSettingsStream, false);
                    }

                    // LL-Unterprojekte löschen
                    string fileSearch = Path.ChangeExtension(projectFilename, "*");
                    foreach(var deleteFile in Directory.GetFiles(Path.GetDirectoryName(fileSearch), Path.GetFileName(fileSearch)))
                    {
                        // Files with the ".ll" extension are skipped (case-insensitive), so they
                        // are never deleted here; every other match is removed, including the
                        // project file itself.
                        if (File.Exists(deleteFile) && string.Compare(Path.GetExtension(deleteFile), ".ll", true) != 0)
                        {
                            File.Delete(deleteFile);
                        }
                    }
                    // The flag is cleared only on the modal path; with an inplace Designer still
                    // open it stays set.
                    Core.IsDesigningFromStream = false;
                }
                else
                {
                    // These names are kept so the inplace Designer's files can be written back and
                    // cleaned up when it closes, which this method cannot do.
                    LastInplaceDesignerPrinterSettingsFile = printerSettingsFilename;
                    LastInplaceDesignerProjectFile = projectFilename;
                }

            }
        }


        /// <summary>
        /// Starts the standard Designer.
        /// </summary>
        /// <param name="designerTitle">Window title.</param>
        /// <param name="projectType">The project type to open.</param>
        /// <param name="projectFile">The filename to open.</param>
        /// <param name="showFileSelect">Indicates, if the Select file dialog should be shown.</param>
        public void Design(String designerTitle, LlProject projectType, String projectFile, bool showFileSelect)
        {
            Design(null, this.Core.GetActiveWindow(), designerTitle, projectType, projectFile, showFileSelect);
        }


        /// <summary>
        /// Starts the Designer.
        /// </summary>
        /// <param name="userData">User Data for the DefineElements Events.</param>
        /// <param name="owner">The window that owns the form.</param>
        /// <param name="designerTitle">Window title.</param>
        /// <param name="projectType">The project type to open.</param>
        /// <param name="projectFile">The filename to open.</param>
        /// <param name="showFileSelect">Indicates, if the Select file dialog should be shown.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Design(object userData, IWin32Window owner, String designerTitle, LlProject projectType, String projectFile, bool showFileSelect)
        {
            Design(userData, owner.Handle, designerTitle, projectType, projectFile, showFileSelect);
        }


        /// <summary>
        /// Starts the Designer.
        /// </summary>
        /// <param name="userData">User Data for the DefineElements Events.</param>
        /// <param name="windowHandle">The window that owns the form.</param>
        /// <param name="designerTitle">Window title.</param>
        /// <param name="projectType">The project type to open.</param>
        /// <param name="projectFile">The filename to open.</param>
        /// <param name="showFileSelect">Indicates, if the Select file dialog should be shown.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Design(object userData, IntPtr windowHandle, String designerTitle, LlProject projectType, String projectFile, bool showFileSelect)
        {
            // The type is corrected before AutoProjectType is saved, so nested jobs see the
            // resolved type.
            projectType = CheckAndCorrectUnknownProjectType(projectType, projectFile);

            // Take care of recursive calls - the print job in the DesingerPrintJobHandler
            // call could get the value instead the same method would set first
            LlProject oldAutoProjectType = AutoProjectType;
            AutoProjectType = projectType;

            try
            {
                if (this.DataSource != null)
                {
                    if (!WebDesignerMode)
                    {
                        AutoDesign(designerTitle, projectType, projectFile, showFileSelect);
                    }
                    else
                    {
                        WebDesignerDesign(designerTitle, projectType, projectFile, showFileSelect);
                    }
                }
                else if (DefineVariables != null || DefineFields != null)
                {
                    SimpleDesign(userData, windowHandle, designerTitle, projectType, projectFile, showFileSelect);
                }
                else
                {
                    // Design needs either a DataSource or a handler for DefineVariables or
                    // DefineFields.
                    throw new LL_NoData_Exception("Please assign a DataSource for designing. If you just want to design some placeholders, a simple List<T> with just one item will do.");
                }
            }
            finally
            {
                AutoProjectType = oldAutoProjectType;
            }
        }


        /// <summary>
        /// Starts the Designer with the elements defined by the DefineVariables and DefineFields events.
        /// </summary>
        /// <param name="userData">Parameter that is passable for any user data while designing.</param>
        /// <param name="windowHandle">The window that owns the form.</param>
        /// <param name="designerTitle">Window title.</param>
        /// <param name="projectType">The project type to open.</param>
        /// <param name="projectFile">The filename to open.</param>
        /// <param name="showFileSelect">Indicates, if the Select file dialog should be shown.</param>
        protected virtual void SimpleDesign(object userData, IntPtr windowHandle, String designerTitle, LlProject projectType, String projectFile, bool showFileSelect)
        {
            // The Designer needs a desktop window, so it is refused in web applications.
            if (IsRunningInWebApp())
            {
                throw new LL_NoWebDesigner_Exception("The Designer is not available in web applications. Make sure to deploy predefined projects or a Winforms application for design.");
            }

            LlProject projectTypeOriginal = projectType;

            int lIndex = 0;
            bool blnMaxCountExceeded = false;
            if (designerTitle == null)
            {
                designerTitle = CategoryDesigner;
            }

            if (showFileSelect)
            {
                this.Core.LlSelectFileDlgTitleEx(windowHandle, designerTitle, projectType, ref projectFile);
            }
            // The handler receives the file name as it was after the selection dialog.
            if (SaveFilename != null)
            {
                OnSaveFilename(new SaveFilenameEventArgs(projectFile, false));
            }

            // Remove additional flags
            if ((projectType & ProjectTypeMask) == LlProject.Label)
                projectType = LlProject.Label;
            else if ((projectType & ProjectTypeMask) == LlProject.Card)
                projectType = LlProject.Card;
            else if ((projectType & ProjectTypeMask) == LlProject.List)
                projectType = LlProject.List;

            if ((projectTypeOriginal & LlProject.NoNameInTitle) == LlProject.NoNameInTitle)
                projectType |= LlProject.NoNameInTitle;


            // The collections are cleared before the Define events so that elements from an
            // earlier run are not carried into this layout.
            ChartFields.Clear();
            Variables.Clear();


            DefineElementsEventArgs e;

            e = new DefineElementsEventArgs(userData, true, lIndex, blnMaxCountExceeded, false);
            OnDefineVariables(e);

            // Fields are only defined for List projects; Label and Card projects get variables
            // alone.
            if (VerifyProjectType(projectType, LlProject.List))
            {
                Fields.Clear();
                e = new DefineElementsEventArgs(userData, true, lIndex, blnMaxCountExceeded, false);
                OnDefineFields(e);
            }

            // Install Designer preview
            object oldPreviewControl = this.PreviewControl;
            // An IDataReader is forward-only and cannot be read a second time for the preview, so
            // the Designer preview is only set up for other data sources.
            bool createPreview = this.AutoDesignerPreview && this.DataSource != null && !(this.DataSource is IDataReader);

            if (createPreview)
            {
                const string strPreviewGuid = "LLDesignerPreview";
                this.PreviewControl = strPreviewGuid;

                this.Core.LlSetOption(LlOption.DesignerPreviewParameter, 1);
                this.Core.LlSetOption(LlOption.DesignerExportParameter, 1);
                // The preview is produced inside the Designer's print job, so that job has to run
                // on the calling thread.
                this.Core.LlSetOption(LlOption.DesignerPrintSingleThreaded, 1); // to work with the preview generating

                this.DesignerPrintJob += AutoDesignerPrintJobHandler;
            }
            try
            {
                _core.LlDefineLayout(windowHandle, designerTitle, projectType, projectFile);
            }
            finally
            {
                // The preview settings and the handler are removed in finally, so they do not stay
                // in force after the Designer closes or throws.
                if (createPreview)
                {
                    this.PreviewControl = oldPreviewControl;
                    this.DesignerPrintJob -= AutoDesignerPrintJobHandler;

                    this.Core.LlSetOption(LlOption.DesignerPreviewParameter, 0);
                    this.Core.LlSetOption(LlOption.DesignerExportParameter, 0);
                }
            }
        }


        protected void SetExportOptions(LlPrintMode printMode)
        {
            String sTarget = string.Empty;
            // Export.Target is only sent when printMode is Export. For other modes sTarget stays
            // empty, so every later parameter goes to the empty target.
            if (ExportOptions.Contains("Export.Target") && printMode == LlPrintMode.Export)
            {
                sTarget = ExportOptions["Export.Target"];
                Core.LlPrintSetOptionString(LlPrintOptionString.Export, sTarget);
            }
            // Export.Target was handled above and is skipped here. Entries with a null value, a
            // null key or an empty key are ignored.
            foreach (string key in ExportOptions.Keys)
            {
                string value = ExportOptions[key];
                if (value != null && key != null && key.Length > 0)
                    if (key != "Export.Target")
                        Core.LlXSetParameter(LlExtensionType.Export, sTarget, key, value);
            }

            bool inWebApp = IsRunningInWebApp();

            // In a web app no dialog can be shown on the server, so every target except the
            // preview runs quiet and its result is not signed.
            if (inWebApp && sTarget != "PRV")
                Core.LlXSetParameter(LlExtensionType.Export, sTarget, "Export.Quiet", "1");

            if (inWebApp && sTarget != "PRV")
                Core.LlXSetParameter(LlExtensionType.Export, sTarget, "Export.SignResult", "0");

            // Options only for ExportPrintJobOptions
            if (Core.Options is ExportPrintJobOptions)
            {
                ExportPrintJobOptions exportOptions = Core.Options as ExportPrintJobOptions;
                var opts = exportOptions.ExportConfiguration.ExportOptions;
                // Export.CustomTarget takes precedence over the enum target. The target is chosen
                // before the loop below, so the configuration's options go to that target.
                if (opts.Contains("Export.CustomTarget"))
                {
                    sTarget = opts["Export.CustomTarget"];
                }
                else
                    sTarget = ExportEnumHelper.GetString(exportOptions.ExportConfiguration.ExportTarget);

                foreach (string key in opts.Keys)
                {
                    string value = opts[key];
                    if (value != null && key != null && key.Length > 0)
                        if (key != "Export.Target")
                            Core.LlXSetParameter(LlExtensionType.Export, sTarget, key, value);
                }

                Core.LlPrintSetOptionString(LlPrintOptionString.Export, sTarget);
                Core.LlXSetParameter(LlExtensionType.Export, sTarget, "Export.Target", sTarget);
                // The configured path is split into a file name and a directory, because the
                // export takes them as two separate parameters.
                Core.LlXSetParameter(LlExtensionType.Export, sTarget, "Export.File", Path.GetFileName(exportOptions.ExportConfiguration.Path));
                Core.LlXSetParameter(LlExtensionType.Export, sTarget, "Export.Path", Path.GetDirectoryName(exportOptions.ExportConfiguration.Path));

                // Export.Quiet is always on for this kind of job, so no export dialog appears.
                // ShowResult follows the configuration.
                Core.LlXSetParameter(LlExtensionType.Export, sTarget, "Export.Quiet", "1");
                Core.LlXSetParameter(LlExtensionType.Export, sTarget, "Export.ShowResult", exportOptions.ExportConfiguration.ShowResult ? "1" : "0");
            }

        }

        /// <summary>
        /// Performs an export with the predefined project.
        /// </summary>
        /// <param name="exportConfiguration">The settings of the export.</param>
        public void Export(ExportConfiguration exportConfiguration)
        {
            try
            {
                if (exportConfiguration == null)
                {
                    throw new ArgumentNullException("exportConfiguration");
                }

                // Without a path, the export is written to a temporary file with the extension
                // that matches the target.
                if (exportConfiguration.Path == null)
                {
                    exportConfiguration.Path = LlCore.LlGetTempFileName("export", ExportEnumHelper.GetExtensionFromExportTarget(exportConfiguration.ExportTarget), 0);
                }

                // For Xls and Xlsx the extension is set to match the target, even when the caller
                // gave a path.
                if (exportConfiguration.ExportTarget == LlExportTarget.Xls ||
                    exportConfiguration.ExportTarget == LlExportTarget.Xlsx)
                {
                    exportConfiguration.Path = Path.ChangeExtension(exportConfiguration.Path,
                             ExportEnumHelper.GetExtensionFromExportTarget(exportConfiguration.ExportTarget));
                }

                ExportPrintJobOptions options = new ExportPrintJobOptions();
                options.BoxType = exportConfiguration.BoxType;
                options.Destination = LlPrintMode.Export;
                options.ExportConfiguration = exportConfiguration;
                options.ProjectFile = exportConfiguration.ProjectFile;
                options.ShowFileSelect = false;
                options.ShowPrintOptions = false;
                Core.Options = options;

                // If the project type cannot be read from the file, AutoProjectType is used
                // instead.
                LlProject projType = LlProject.Unknown;
                try
                {
                    projType = CheckAndCorrectUnknownProjectType(exportConfiguration.ProjectType, exportConfiguration.ProjectFile);
                }
                catch (LL_CfgNotFound_Exception)
                {
                    projType = AutoProjectType;
                }

                if (exportConfiguration.ProjectFileStream != null)
                {
                    Print(projType, exportConfiguration.ProjectFileStream,
                          exportConfiguration.PrinterSettingsStream);
                }
                else
                {
                    Print(projType);
                }

                // The output is copied into ExportStream, and the file is then deleted in the
                // finally block, so when a stream is given no file is left on disk.
                if (exportConfiguration.ExportStream != null)
                    StreamSerializationHelper.FileToStream(exportConfiguration.Path, exportConfiguration.ExportStream, true);
            }
            finally
            {
                // The options are cleared after every run, also a failed one, so a later print is
                // no export.
                Core.Options = null;

                // The file is deleted only when a stream was asked for. With no stream, the
                // exported file is the result and is left in place.
                if (exportConfiguration != null && exportConfiguration.ExportStream != null && File.Exists(exportConfiguration.Path))
                    File.Delete(exportConfiguration.Path);
            }
        }

        /// <summary>
        /// In case of no project type is set the content is analyzed and set.
        /// </summary>
        /// <param name="projectType">The project type including additional flags.</param>
        /// <param name="projectFileOrRepoID">The project file or repository id to analyze.</param>
        /// <returns>The project type with the additional flags kept.</returns>
        private LlProject CheckAndCorrectUnknownProjectType(LlProject projectType, string projectFileOrRepoID)
        {
            // The low four bits hold the base project type and the higher bits hold extra flags. A
            // base of zero means unknown, so the type is taken from the file or from
            // AutoProjectType while the caller's flags are kept.
            if ((projectType & ProjectTypeMask) == 0)
            {
                if (!string.IsNullOrEmpty(projectFileOrRepoID))
                {
                    // Example: with projectType 0x8000 and a file read as type 0x2, the result is
                    // 0x8002. A negative result from LlUtilsGetProjectType is turned into an
                    // exception by CheckReturn, which is why Export catches
                    // LL_CfgNotFound_Exception.
                    return (projectType & ~ProjectTypeMask) | (LlProject)LLException.CheckReturn((int)this.Core.LlUtilsGetProjectType(projectFileOrRepoID));
                }

                // With no file to read, the flags are OR-ed onto AutoProjectType. If
                // AutoProjectType carries flags of its own, they are kept as well.
                return AutoProjectType | projectType & ~ProjectTypeMask;
            }
            else
            {
                return projectType;
            }
        }

        /// <summary>
        /// Triggers an automatic export that has already been prepared in the UI thread.
        /// </summary>
        /// <param name="sessionHandle">LL Print Job handle.</param>
        /// <param name="reportId">Job handle.</param>
        /// <param name="exportFormat">The export format.</param>
        /// <param name="exportPath">The path to the export.</param>
        /// <param name="exportFile">The file to export.</param>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public void TriggerPrint(int sessionHandle, string reportId, string exportFormat, string exportPath, string exportFile)
        {
            TriggerPrint(sessionHandle, reportId, exportFormat, exportPath, exportFile, 0);
        }

        /// <summary>
        /// Triggers an automatic export that has already been prepared in the UI thread.
        /// </summary>
        /// <param name="sessionHandle">LL Print Job handle.</param>
        /// <param name="reportId">Job handle.</param>
        /// <param name="exportFormat">The export format.</param>
        /// <param name="exportPath">The path to the export.</param>
        /// <param name="exportFile">The file to export.</param>
        /// <param name="flags">Flags passed on to the trigger export.</param>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public void TriggerPrint(int sessionHandle, string reportId, string exportFormat, string exportPath, string exportFile, int flags)
        {
            // Drill-down and report parameter printing are set up before the export is triggered,
            // so the triggered job can use them.
            this.InitDrillDown();
            this.InitReportParameterPrinting();

            TriggeredPrintJobInfo info = new TriggeredPrintJobInfo();
            info.ExportPath = exportPath;
            info.ExportFile = exportFile;

            // The info is stored under reportId so it can be found when the triggered job runs.
            // Add throws if the same reportId is already registered.
            this.TriggeredPrintJobInfos.Add(reportId, info);

            Core.LlTriggerExport(sessionHandle, reportId, exportFormat, flags);
        }

        /// <summary>
        /// Shortcut method for printing the predefined project.
        /// </summary>
        /// <param name="printerName">The printer to use.</param>
        public void Print(String printerName)
        {
            // FixedPrinterName is set on Core and is not reset after printing, so later print jobs
            // use the same printer.
            this.Core.FixedPrinterName = printerName;
            Print();
        }

        /// <summary>
        /// Shortcut method for printing the predefined project.
        /// </summary>
        /// <param name="printerName">The printer to use.</param>
        /// <param name="projectType">The document type to print.</param>
        public void Print(String printerName, LlProject projectType)
        {
            this.Core.FixedPrinterName = printerName;
            Print(projectType);
        }

        /// <summary>
        /// Shortcut method for printing the predefined project.
        /// </summary>
        /// <param name="printerName">The printer to use.</param>
        /// <param name="projectType">The document type to print.</param>
        /// <param name="projectFile">The filename to print.</param>
        public void Print(String printerName, LlProject projectType, String projectFile)
        {
            this.Core.FixedPrinterName = printerName;
            Print(projectType, projectFile);
        }


        /// <summary>
        /// Performs a Print job based on given parameters of this Method.
        /// If the DataSource Property of this component instance is set, it will work automatically.
        /// </summary>
        public void Print()
        {
            if (this.DataSource != null)
            {
                Print(AutoProjectType);
            }
            else
            {
                // Without a DataSource, printing defaults to a List project.
                Print(LlProject.List);
            }
        }


        /// <summary>
        /// Performs a Print job based on AutoProject and AutoProjectStream settings and the given parameters of this Method.
        /// </summary>
        /// <param name="projectType">The document type to print.</param>
        public void Print(LlProject projectType)
        {
            if (this.DataSource != null)
            {
                if (AutoProjectStream == null)
                {
                    Print(projectType, AutoProjectFile, AutoShowSelectFile);
                }
                else
                {
                    Print(projectType, AutoProjectStream);
                }
            }
            else
            {
                // Without a DataSource, the file select dialog is always shown.
                Print(projectType, String.Empty, true);
            }
        }


        /// <summary>
        /// Performs a Print job based on AutoProject and AutoProjectStream settings and the given parameters of this Method.
        /// </summary>
        /// <param name="projectType">The document type to print.</param>
        /// <param name="projectFileStream">The stream the project is stored in.</param>
        public void Print(LlProject projectType, Stream projectFileStream)
        {
            this.Print(projectType, projectFileStream, null);

        }


        /// <summary>
        /// Performs a Print job based on AutoProject and AutoProjectStream settings and the given parameters of this Method.
        /// </summary>
        /// <param name="projectType">The document type to print.</param>
        /// <param name="projectStream">The stream the project is stored in.</param>
        /// <param name="printerSettingsStream">The stream the optional printer settings project is passed with.</param>
        public void Print(LlProject projectType, Stream projectStream, Stream printerSettingsStream)
        {
            if (projectStream == null)
            {
                throw new ArgumentNullException("projectStream");
            }

            string projectFile = "";
            // As in Design, the stream is turned into a temporary file because printing works on a
            // project file name.
            var projectFilename = StreamSerializationHelper.StreamToFile(projectStream, "llstream", FileExtensions.GetFileExtension(projectType, LlFileType.Project), true);
            if (printerSettingsStream != null)
            {
                // The printer settings file is named after the temporary project file, so it is
                // matched by the same wildcard cleanup in the finally block.
                projectFile = StreamSerializationHelper.StreamToFile(
                      printerSettingsStream, projectFilename, FileExtensions.GetFileExtension(projectType, LlFileType.PrinterSettings), false);
            }

            try
            {
                if (this.Core.Options is ExportPrintJobOptions)
                {
                    // An export started through Export has already stored the caller's project
                    // file in its options; it is swapped here for the temporary file that really
                    // holds the project.
                    Core.Options.ProjectFile = projectFilename;
                }
                Print(projectType, projectFilename, false);
            }
            finally
            {
                // Only the printer settings are written back, since printing can change them but
                // not the project; the project stream is left as it was.
                if (!string.IsNullOrEmpty(projectFile))
                {
                    StreamSerializationHelper.FileToStream(projectFile, printerSettingsStream, false);
                }

                //remove LL-Subprojects
                string fileSearch = Path.ChangeExtension(projectFilename, "*");
                foreach (var deleteFile in Directory.GetFiles(Path.GetDirectoryName(fileSearch), Path.GetFileName(fileSearch)))
                {
                    // Files are not deleted at once but queued in _filesToDelete, because the
                    // print job may still hold them open. The lock guards the shared list and the
                    // Contains check keeps each path in it only once.
                    lock (this._filesToDelete)
                    {
                        if (File.Exists(deleteFile) &&
                            string.Compare(Path.GetExtension(deleteFile), ".ll", true) != 0 &&
                            !this._filesToDelete.Contains(deleteFile))
                        {
                            this._filesToDelete.Add(deleteFile);
                        }
                    }
                }
            }
        }



        /// <summary>
        /// Performs a Print job based on AutoProject and AutoProjectFile settings and the given parameters of this Method.
        /// </summary>
        /// <param name="projectType">The document type to print.</param>
        /// <param name="projectFile">The filename to print.</param>
        public void Print(LlProject projectType, String projectFile)
        {
            if (this.DataSource != null)
            {
                Print(projectType, projectFile, AutoShowSelectFile);
            }
            else
            {
                Print(projectType, projectFile, false);
            }
        }

        /// <summary>
        /// Performs a Print job based on AutoProject and AutoProjectFile settings and the given parameters of this Method.
        /// </summary>
        /// <param name="projectType">The document type to print.</param>
        /// <param name="projectFile">The filename to print.</param>
        /// <param name="showFileSelect">Shows the file select dialog.</param>
        public void Print(LlProject projectType, String projectFile, bool showFileSelect)
        {
            if (this.DataSource != null)
            {
                Print(projectType, projectFile, showFileSelect, AutoDestination);
            }
            else
            {
                // Without a DataSource, the job defaults to the Export destination.
                Print(projectType, projectFile, showFileSelect, LlPrintMode.Export);
            }
        }


        /// <summary>
        /// Performs a Print job based on AutoProject and AutoProjectFile settings of this component instance and the given parameters of this Method.
        /// </summary>
        /// <param name="projectType">The document type to print.</param>
        /// <param name="projectFile">The filename to print.</param>
        /// <param name="showFileSelect">Shows the file select dialog.</param>
        /// <param name="printMode">The destination of this print job.</param>
        public void Print(LlProject projectType, String projectFile, bool showFileSelect, LlPrintMode printMode)
        {
            if (this.DataSource != null)
            {
                Print(null, projectType, projectFile, showFileSelect, printMode, AutoBoxType, this.Core.GetActiveWindow(), AutoDialogTitle, AutoShowPrintOptions, this.Core.TempPath);
            }
            else
            {
                // Without a DataSource, no Auto settings are used: a Normalwait progress box, an
                // empty title and the print options dialog shown.
                Print(null, projectType, projectFile, showFileSelect, printMode, LlBoxType.Normalwait, this.Core.GetActiveWindow(), String.Empty, true, this.Core.TempPath);
            }
        }


        /// <summary>
        /// Starts a normal print job and if this component instance has its DataSource initialized, it uses the DataSource as a provider.
        /// If no DataSource ist set it uses the interal DefineElement method to print.
        /// </summary>
        /// <param name="userData">User Data for the DefineElements Events.</param>
        /// <param name="projectType">The project type to open.</param>
        /// <param name="projectFile">The filename to open.</param>
        /// <param name="showFileSelect">Indicates, if the Select file dialog should be shown.</param>
        /// <param name="printMode">The destination of this print job.</param>
        /// <param name="boxType">The progress dialog type to use.</param>
        /// <param name="owner">The window that owns the form.</param>
        /// <param name="dialogTitle">The title of the progress dialog window.</param>
        /// <param name="showPrintOptions">Indicates, if the Export Options dialog should be shown.</param>
        /// <param name="tempPath">The directory location where temporary files are created.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Print(object userData, LlProject projectType, String projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IWin32Window owner, String dialogTitle, bool showPrintOptions, String tempPath)
        {
            this.Print(userData, projectType, projectFile, showFileSelect, printMode, boxType, owner.Handle, dialogTitle, showPrintOptions, tempPath);
        }


        /// <summary>
        ///  Shows modal print or export job progress dialog.
        /// </summary>
        /// <param name="projectType">The project type to open.</param>
        /// <param name="projectFile">Projectfilename.</param>
        /// <param name="showFileSelect">If set, shows the file select dialog.</param> 
        /// <param name="printMode">Print destination.</param>
        /// <param name="tempPath">Temporary path.</param>
        /// <param name="dialogTitle">Window title.</param>
        /// <param name="boxType">Progress box style.</param> 
        /// <param name="showPrintOptions">Print options visible (export ...)</param> 
        public void Print(LlProject projectType, String projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, String dialogTitle, bool showPrintOptions, String tempPath)
        {
            this.Print(null, projectType, projectFile, showFileSelect, printMode, boxType, this.Core.GetActiveWindow(), dialogTitle, showPrintOptions, tempPath);
        }


        /// <summary>
        ///  Shows modal print or export job progress dialog.
        /// </summary>
        /// <param name="userData">Additional user data.</param>
        /// <param name="projectType">The project type to open.</param>
        /// <param name="projectFile">Projectfilename.</param>
        /// <param name="showFileSelect">Show file select dialog.</param> 
        /// <param name="printMode">Print destination.</param>
        /// <param name="tempPath">Temporary path.</param>
        /// <param name="boxType">Progress box type.</param> 
        /// <param name="windowHandle">The window handle that should be the owner of the resulting dialogs.</param>
        /// <param name="dialogTitle">Window title.</param>
        /// <param name="showPrintOptions">Print options visible (export ...)</param> 
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void Print(object userData, LlProject projectType, String projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IntPtr windowHandle, String dialogTitle, bool showPrintOptions, String tempPath)
        {
            // Same save and restore as in Design. The corrected type is visible to the whole job,
            // including nested calls, and the old value is restored even on failure.
            var oldAutoProjectType = AutoProjectType;

            this.AutoProjectType = CheckAndCorrectUnknownProjectType(projectType, projectFile);
            try
            {
                if (this.DataSource != null)
                {
                    // The caller's projectType is passed on, not the corrected one. The corrected
                    // value reaches the job only through AutoProjectType.
                    AutoPrint(projectType, projectFile, showFileSelect, printMode, boxType, windowHandle, dialogTitle, showPrintOptions, tempPath);
                }
                else if (DefineVariables != null || DefineFields != null)
                {
                    SimplePrint(userData, projectType, projectFile, showFileSelect, printMode, boxType, windowHandle, dialogTitle, showPrintOptions, tempPath);
                }
                else
                {
                    // Printing needs either a DataSource or a handler for DefineVariables or
                    // DefineFields.
                    throw new LL_NoData_Exception("Please assign a DataSource for printing. If you just want to print some placeholders, a simple List<T> with just one item will do.");
                }
            }
            finally
            {
                AutoProjectType = oldAutoProjectType;
            }

        }
    }

    #endregion
}
