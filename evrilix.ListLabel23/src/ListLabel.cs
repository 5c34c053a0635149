#nullable enable
#pragma warning disable CA1416 // supported on Windows only

using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.DesignerExtensions;
using evrilix.ListLabel23.Repository;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Text;
using System.IO;
using System.Runtime.InteropServices;
using System.Security.AccessControl;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Threading;
using System.Windows.Forms;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// This is the main component for working with reports through the ListLabel class library. <br />
    /// You use ListLabel to silently print reports, to create complex print previews or to attach the designer to your application. <br />
    /// After you've set up your reporting environment, you should be able to use the public ListLabel methods to do your desired task.
    /// </summary>
	[CLSCompliant(true)]
    [
        ComVisible(true),
        DefaultProperty("DataSource"),
        ToolboxItem(true),
        ToolboxBitmap(typeof(resfinder), "evrilix.ListLabel23.ListLabel.bmp"),
        DesignTimeVisible(true),
        DesignerCategory("Component"),
        Description("The main component used for printing, designing and exporting.")
    ]
    [DefaultBindingProperty("")]
    [ComplexBindingProperties("DataSource", "DataMember" )]
    public partial class ListLabel : Component, IDesignerFunctionEnumeration, IDesignerObjectEnumeration, IDisposable
    {
        private ReadOnlyCollection<ITableRelation>? _relationsOfCurrentProvider;
        private ReadOnlyCollection<ITable>? _tablesOfCurrentProvider;
        private const string _nativeAggregateFunctionPrefix = "Native";

        #region region resources: Category names, Call Back
        #region category
        private const string CategoryPrintDesign = "Print & Design methods";
        private const string CategoryDesigner = "Designer";
        private const string CategoryPreview = "Preview";
        private const string CategoryPrint = "Print";
        private const string CategoryRepres = "Representation Codes";
        private const string CategoryConfigurations = "Configurations";
        private const string CategoryData = "Data";
        #endregion

        protected const int OBJ_ENHMETAFILE = 13;
        protected const int OBJ_BITMAP = 7;

        #region callback
        private LlCallbackHandler? _callbackHandler;
        private LlDialog3DText _dialog3DText;		// Handling on 3D text dialog event
        private LlDialogFrame _dialogFrame;			// Handling of Designer Frame editor event

        /// <summary>
        /// Handling of the print preview event. If a printpreview control is set, it is initialized with the specified control. If the printpreview control is a PrintPreviewControl,
        /// the printpreview document can be accessed and manipulated. If specified, the PreviewDialog is initialized as well. There will be no effect if no printpreview is
        /// initialized by the user. If a PrintPreviewDialog is added, all other types of preview will be disregarded.
        /// </summary>
        private object? _previewControl;
        #endregion

        #region object and event handlers
        private DesignerFunctionCollection? _designerFunctions;
        private DesignerObjectCollection? _designerObjects;
        private DesignerActionCollection? _designerActions;

        private LlDebug _debug;
        private ListLabelExportOptions? _exportOptions;
        private ProjectParameters? _projectParameters;
        private FileExtensions? _fileExtensions;
        #endregion
        #endregion

        #region members
        private LlCore? _core;											// ListLabel core-object
        private int _creatingThreadId = 0;              // Thread-ID of the thread where the core-object was created
        private ILlLogger? _logger;

        private bool _disposed;										// Flag for avoiding multiple disposes of the object
        private int _refCountLLXBase;									// Reference counter for the LLXCore used. LLXCore uses this for releasing the LL core itself.
        private DataBindingMode _databindingMode = DataBindingMode.FixedTables;

        private ListLabelDesignerWorkspace? internalDesignerWorkspace;	// Hook to internal designer workspace
        private IRepository? _fileRepository;										// Hook to internal file repository
        private static int jobId = 1; // Counter for print job ids

        private ListLabelPrintWorker? _worker;

        /// <summary>
        /// The Designer Thread that is created by the Designer print job callback.
        /// </summary>
        private Thread? _designerPrintJobThread;

        /// <summary>
        /// List that keeps all child table adapters that are associated with the parent.
        /// </summary>
        private List<Component> _tableAdapters = new List<Component>();       // Table adapter constructs, that are associated with the parent IDbContext

        private object? m_DataSource;
        private bool _forceSingleThread;
        private IDataProvider? _dataProvider;
        private DesignerFunctionCollection.DesignerFunctionEnumerator? m_DesignerFunctionEnumerator;
        private DesignerObjectCollection.DesignerObjectEnumerator? m_DesignerObjectEnumerator;
        #endregion

        #region Properties
        #region Browsable Properties
        #region Data

        /// <summary>
        /// <para>Specifies the maximum depth of relational data to be respected when binding to or printing from a data source. When bound to an ADO.Net DataSet, this property represents the nesting depth of a tables hierarchy to be considered; this allows for multi-level master-detail lists. A setting of 1 would, for example, print a list of customer-order detail with each customer's master data. A setting of 2 would add a second level, i.e. order header and order detail within each customer.</para>
        /// <para>the minimum is 1, maximum is 6. Users should ensure to create a project with a structure that fits the data source. When printing a report that is based on a master-detail nesting of two levels using MaximumDataDefinitionRecursionDepth = 3, a warning will be generated and no data will be printed.</para>
        /// </summary>
        [DefaultValue(2), Browsable(false)]
        public int MaximumDataDefinitionRecursionDepth { get; set; } = 2;
        /// <summary>
        /// This is an internal property that should not be used by anything else other than the ListLabelDesigner project. Sets whether the schema passed for the preview of the designer shall be a table schema or a file schema.
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public bool UseTableSchemaForDesignMode { get; set; } = false;
        #endregion
        #endregion
        #endregion

        #region Print und Design

        #region Data Provider Printing
        /// <summary>
        /// This method manages the main print process for all relational data provider. The main work flow is as follow:<br />
        /// 1. Init the LL Printing<br />
        /// 2. print the current row<br />
        /// 3. if the current table has child tables -> do print all child tables connected with the master <br />
        /// 4. move to the next row and continue on top of step 2. until the table is at EOF
        /// </summary>
        /// <param name="dataSource">he data provider instance representing the data source for this report</param>
        /// <param name="projectFile">the file name of this report project</param>
        /// <param name="showFileSelect">does the file selection dialog should be shown</param>
        /// <param name="printMode">the print mode which should be used for this report</param>
        /// <param name="boxType">the status display box to be shown</param>
        /// <param name="windowHandle">the Windows handle of the parent window</param>
        /// <param name="dialogTitle">the title for the print dialog and the file dialog</param>
        /// <param name="showPrintOptions">should the print dialog should be shown</param>
        /// <param name="tempPath">the directory for the output file, if set</param>
        /// <exception cref="LL_NoData_Exception">throw this exception if the passed data source holds no table</exception>
        protected virtual void PrintReportFromRelationalDataSource(IDataProvider dataSource, string projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, nint windowHandle, string dialogTitle, bool showPrintOptions, string tempPath)
        {
            if (dataSource.Tables.Count <= 0)
            {
                throw new LL_NoData_Exception(Core!.LoadString((int)Strings.IDS_NODATA_EXCEPTION));
            }

            // not the first time printing scenario with TriggeredPrintJobOptions
            if (Core!.Options != null)
            {
                projectFile = Core.Options.ProjectFile;
                showFileSelect = Core.Options.ShowFileSelect;
                showPrintOptions = Core.Options.ShowPrintOptions;
                printMode = Core.Options.Destination;
                boxType = Core.Options.BoxType;
            }

            if ((Core!.Options is not DrilldownPrintJobOptions) && (printMode == LlPrintMode.PreviewControl))
            {
                // when printing into preview, the preview must be reset, so that it
                // gets loaded again after printing
                ListLabelPreviewControl? pc = PreviewControl as ListLabelPreviewControl;
                if (pc != null && !string.IsNullOrEmpty(pc.FileName))
                {
                    pc.FileName = string.Empty;
                }
            }

            // Preserve the intended destination to ensure we preview the document as a printer destination
            // is usually enforced when the Designer is running in one of the preview modes.
            bool shouldPreview = printMode == LlPrintMode.Preview;
            bool previousIncrementalPreview = IncrementalPreview;

            int countRecordsInRootTable = 0;
            if (Core!.Options is DrilldownPrintJobOptions)
            {
                dataSource = ((DrilldownPrintJobOptions)Core!.Options).DataSource;
            }
            else
            {
                InitDrillDown();
            }

            InitReportParameterPrinting();
            InitPrintingFromRelationalDataSource(dataSource, projectFile, showFileSelect, printMode, dialogTitle, tempPath, LlProject.List);
            projectFile = Core.FileNamePendingPrint;

            DisposableTable? rootTable = null;
            try
            {
                IEnumerator<ITableRow>? rootTableRowsEnumerator = null;

                bool bUseMasterSlaveAutoMapping = (AutoMasterMode == LlAutoMasterMode.AsVariables);

                // Master/detail will internally be realized by maintaining LL variables and
                // letting the user bind to those variables in the report design tool.
                if (!string.IsNullOrEmpty(DataMember))
                {
                    // Establish a connection to the record source only if we are going to need it.
                    rootTable = DisposableTable.GetDisposableTable(dataSource.GetTable(DataMember));

                    if (rootTable.SupportsCount)
                    {
                        countRecordsInRootTable = rootTable.Count;
                    }
                }
                else
                {
                    bUseMasterSlaveAutoMapping = false;
                }

                PassDataStructureFromRelationalDataSource(dataSource, false);

                bool bUseProgressBox = _tablesOfCurrentProvider!.Count > 0 && _tablesOfCurrentProvider[0].SupportsCount;

                // make sure a marquee will be used for tables that do not support counting
                if (!bUseProgressBox)
                {
                    switch (boxType)
                    {
                        case LlBoxType.NormalMeter:
                        case LlBoxType.BridgeMeter:
                        case LlBoxType.StandardAbort:
                            boxType = LlBoxType.Marquee;
                            break;
                    }
                }

                LlBoxType finalBoxType = boxType;

                if (IsRunningInWebApp())
                {
                    finalBoxType = LlBoxType.None;
                }

                // Perform the required printing with box
                Core.LlPrintWithBoxStart(LlProject.List, Core.FileNamePendingPrint!, printMode, finalBoxType, Core.GetActiveWindow(), dialogTitle);

                // callback for external options
                OnDefinePrintOptions(EventArgs.Empty);

                // In case of export or preview ensures printer dialog has no effect by setting the output destination after defining print options
                if (printMode == LlPrintMode.Export || printMode == LlPrintMode.Preview || printMode == LlPrintMode.PreviewControl)
                {
                    SetExportOptions(printMode);
                }

                // get the default output name for preview
                string outFile = Core.LlGetOptionString(LlOptionString.PreviewFileName);
                string? executeExportFormat = null;
                bool suppressDialog = false;

#if NETCOREAPP
#pragma warning disable CA1416 // supported on Windows only
#endif
                if (Core.Options is DesignerPrintJobOptions)
                {
                    // set export options if requested
                    executeExportFormat = ((DesignerPrintJobOptions)Core.Options).FixedExportFormat;
                    suppressDialog = ((DesignerPrintJobOptions)Core.Options).SuppressDialog;
                }
                else if (Core!.Options is TriggeredPrintJobOptions)
                {
                    TriggeredPrintJobOptions o = ((TriggeredPrintJobOptions)Core!.Options);
                    executeExportFormat = o.ExportFormat;
                    suppressDialog = true; // triggered print jobs cannot show the output dialog

                    // export needs Export.Path and Export.File parameter with absolute file names
                    Core!.LlXSetParameter(LlExtensionType.Export, executeExportFormat, "Export.Path", o.ExportPath);
                    Core.LlXSetParameter(LlExtensionType.Export, executeExportFormat, "Export.File", o.ExportFile);

                    #region Quiet export for triggered print jobs
                    Core.LlXSetParameter(LlExtensionType.Export, executeExportFormat, "Export.Quiet", "1");
                    Core.LlSetOption(259, 1);
                    #endregion
                }
#if NETCOREAPP
#pragma warning restore CA1416 // supported on Windows only
#endif

                if (!string.IsNullOrEmpty(executeExportFormat))
                {
                    Core!.LlPrintSetOptionString(LlPrintOptionString.Export, executeExportFormat);
                }

                if (!suppressDialog)
                {
                    // Perform the print options dialog (if requested) or update print options
                    if (showPrintOptions && !IsRunningInWebApp())
                    {
                        Core!.LlPrintSetOption(LlPrintOption.Dialog_OnlyPrinterCopies, 1);
                        Core.LlPrintOptionsDialog(Core.GetActiveWindow(), dialogTitle);
                        if (printMode != LlPrintMode.PreviewControl)
                        {
                            shouldPreview = Core.LlPrintGetOption(LlPrintOption.Dialog_Destination) == DialogDestinationPreview;
                        }
                    }
                }

                string printerName = string.Empty;
                string printerPort = string.Empty;
                Core.LlPrintGetPrinterInfo(ref printerName, ref printerPort);

                string realDialogTitle;
                if (string.IsNullOrEmpty(dialogTitle))
                {
                    realDialogTitle = printerName;
                }
                else
                {
                    realDialogTitle = dialogTitle;
                }

                // define the data of the first row of the root table
                if (bUseMasterSlaveAutoMapping)
                {
                    rootTableRowsEnumerator = rootTable!.Rows.GetEnumerator();
                    if (rootTableRowsEnumerator.MoveNext())
                    {
                        using DisposableTableRow rootRow = new DisposableTableRow(rootTableRowsEnumerator.Current);
                        DefineData(dataSource, rootRow, 0);
                    }
                    else
                    {
                        throw new LL_NoData_Exception("Database contains no data or is not accessible.");
                    }
                }

                int level = bUseMasterSlaveAutoMapping ? 1 : 0;
                int masterRow = 0;
                OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));

                try
                {
                    while (!Core.LlPrint())
                    {
                        OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                    }
                }
                catch (LL_CannotCreateTempFile_Exception)
                {
                    DisposableTable.TryDispose(ref rootTable);
                    throw new LL_CannotCreateTempFile_Exception("No sufficient rights to create a file. When printing to export, make sure you have assigned sufficient rights to Export.Path and Export.File");
                }

                while (Core.LlPrintGetOption(LlPrintOption.PageIndex) <= Core.LlPrintGetOption(LlPrintOption.LastPage))
                {
                    int tableNo = 0;
                    int nResult = 0;

                    //
                    // check the name of the currently printed table
                    //
                    string printableTable = string.Empty;
                    DisposableTable? table = null;

                    try
                    {
                        if (Core.LlPrintDbGetRootTableCount() != 0)
                        {
                            do
                            {
                                printableTable = Core.LlPrintDbGetCurrentTable();

                                if (string.IsNullOrEmpty(printableTable))
                                {
                                    break; // table loop
                                }

                                if (printableTable == "LLStaticTable") // this is a trick to print normal variables again!!
                                {
                                    //
                                    // printing fields of the main layout
                                    //
                                    nResult = Core.LlPrintFields();
                                    for (; nResult == LlConst.LL_WRN_REPEAT_DATA; nResult = Core.LlPrintFields())
                                    {
                                        // do nothing here, main layout fields can not be separated by pages
                                        OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                                        Core.LlPrint();
                                    }

                                    //
                                    // run LlPrintFieldsEnd() to end this table and process remaining pagebreaks
                                    //
                                    nResult = Core.LlPrintFieldsEnd();
                                    for (; nResult == LlConst.LL_WRN_REPEAT_DATA; nResult = Core.LlPrintFieldsEnd())
                                    {
                                        // service notifications
                                        OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                                        // do nothing here, main layout fields can not be separated by pages
                                    }
                                }
                                else
                                {
                                    //
                                    // get the underlying table
                                    //
                                    string? printableTableSortOrder = Core.LlPrintDbGetCurrentTableSortOrder(); // ask LL whether the UL sorting has been activated
                                    IEnumerator<ITableRow>? rowsEnumerator;

                                    lock (_lockObject)
                                    {
                                        if (bUseMasterSlaveAutoMapping && !string.IsNullOrEmpty(Core.LlPrintDbGetCurrentTableRelation()))
                                        {
                                            using (DisposableTableRow rootRow = new DisposableTableRow(rootTableRowsEnumerator!.Current))
                                            {
                                                table = DisposableTable.GetDisposableTable(rootRow.GetChildTable(dataSource.GetRelation(Core.LlPrintDbGetCurrentTableRelation()!)));
                                            }

                                            if (table == null)
                                            {
                                                throw new LL_BadDatabaseStructure_Exception("GetChildTable() did not return any data.");
                                            }
                                        }
                                        else
                                        {
                                            table = DisposableTable.GetDisposableTable(dataSource.GetTable(printableTable));

                                            if (table.SupportsFiltering)
                                            {
                                                table.ApplyFilter(string.Empty);
                                            }
                                        }

                                        DrilldownPrintJobOptions? drilldownOptions = Core.Options as DrilldownPrintJobOptions;
                                        if (drilldownOptions != null && drilldownOptions.TableName == table.TableName)
                                        {
                                            table.ApplyFilter(drilldownOptions.FilterString);
                                        }

                                        if (!string.IsNullOrEmpty(printableTableSortOrder))
                                        {
                                            table.ApplySort(printableTableSortOrder);
                                        }

                                        // Check sub report filter
                                        CheckAndApplyAdvancedFilter(table.Table);

                                        tableNo++;
                                        rowsEnumerator = table.Rows.GetEnumerator();
                                    }

                                    nResult = PrintInterfaceTable(dataSource, rowsEnumerator, table.Table, level, tableNo, realDialogTitle, boxType);
                                }
                            }
                            while (nResult == -996);
                        }
                    }
                    finally
                    {
                        DisposableTable.TryDispose(ref table);
                    }

                    if (!bUseMasterSlaveAutoMapping)
                    {
                        break;
                    }

                    ++masterRow;

                    // no further row in the root table: printing is finished
                    if (!rootTableRowsEnumerator!.MoveNext())
                    {
                        break;
                    }

                    if (bUseProgressBox)
                    {
                        int progress = System.Convert.ToInt32(((double)masterRow / (double)countRecordsInRootTable) * 100);

                        if (NotifyProgress != null)
                        {
                            NotifyProgressEventArgs args = new NotifyProgressEventArgs(ref realDialogTitle, progress, NotifyProgressEventType.PrintProgress);
                            OnNotifyProgress(args);
                        }

                        Core.LlPrintSetBoxText(realDialogTitle, progress);
                    }

                    Core.LlPrintResetProjectState();
                    using (DisposableTableRow rootRow = new DisposableTableRow(rootTableRowsEnumerator.Current))
                    {
                        DefineData(dataSource, rootRow, 0);
                    }
                    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));

                    while (!Core.LlPrint())
                    {
                        OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                    }
                }

                if (Core.LlPrintGetOption(LlPrintOption.PageIndex) > Core.LlPrintGetOption(LlPrintOption.LastPage))
                {
                    if (Core != null && AutoDestination == LlPrintMode.PreviewControl)
                    {
                        Core!.LlPrintAbort();
                    }
                }

                if (bUseProgressBox && NotifyProgress != null)
                {
                    int progress = 100;
                    NotifyProgressEventArgs args = new NotifyProgressEventArgs(ref realDialogTitle, progress, NotifyProgressEventType.PrintProgress);
                    OnNotifyProgress(args);
                }

                Core!.LlPrintEnd(0);
                if (rootTableRowsEnumerator != null)
                {
                    rootTableRowsEnumerator.Dispose();
                }

                if (string.IsNullOrEmpty(outFile))
                {
                    outFile = Path.ChangeExtension(projectFile, ".ll");
                }

                if (!string.IsNullOrEmpty(tempPath))
                {
                    string fileName = Path.GetFileName(outFile);
                    outFile = Path.Combine(tempPath, fileName);
                }

                if (shouldPreview)
                {
                    Core!.LlPreviewDisplay(outFile, string.Empty, Core.GetActiveWindow());
                    Core.LlPreviewDeleteFiles(outFile, string.Empty);
                }

                if (printMode == LlPrintMode.PreviewControl && !IncrementalPreview)
                {
                    IncrementalPreview = previousIncrementalPreview;

                    // if there was no incremental preview enabled by the user the preview control must be rebound to printing result

                    if (PreviewControl != null)
                    {
                        PrintPreviewControl? previewControl = PreviewControl as PrintPreviewControl;
                        if (previewControl != null)
                            previewControl.Document = new ListLabelDocument(new PreviewFile(outFile, true));

                        PrintPreviewDialog? previewDlg = PreviewControl as PrintPreviewDialog;
                        if (previewDlg != null)
                            previewDlg.Document = new ListLabelDocument(new PreviewFile(outFile, true));

                        ListLabelDocument? ListLabelDoc = PreviewControl as ListLabelDocument;
                        if (ListLabelDoc != null)
                            ListLabelDoc.PreviewFile = new PreviewFile(outFile, true);

                        ListLabelPreviewControl? pc = PreviewControl as ListLabelPreviewControl;
                        if (pc != null)
                            pc.FileName = outFile;
                    }
                }
            }
            finally
            {
                DisposableTable.TryDispose(ref rootTable);
            }
        }

        private void CheckAndApplyAdvancedFilter(ITable table)
        {
            if (table is IAdvancedFiltering advanced)
            {
                object filter = string.Empty;
                object? arguments = null;

                Core!.LlPrintDbGetCurrentTableFilter(ref filter, ref arguments);

                if (filter != null && !string.IsNullOrEmpty(filter.ToString()))
                {
                    advanced.ApplyAdvancedFilter(filter.ToString()!, arguments as object[]);
                }
            }
        }


        /// <summary>
        /// Prints a master table with all its detail tables until all files are left
        /// </summary>
        /// <param name="dataSource">the data source of the report</param>
        /// <param name="rowsEnumerator">an enumerator allowing to iterate over all rows</param>
        /// <param name="table">The table to be iterated over</param>
        /// <param name="level">the current level (1=master table is the highest printable level)</param>
        /// <param name="currentTableNo">The number of the currently processed master table</param>
        /// <param name="printBoxInfo">The driectory name to show in the box status window</param>
        /// <param name="boxType">the current state of the boy status window</param>
        /// <returns>the result of the last print call</returns>
        /// <exception cref="LL_BadDatabaseStructure_Exception">an exception is thrown if this levl has a detail table which cannot be resolved in the bound data source</exception>
        protected int PrintInterfaceTable(IDataProvider dataSource, IEnumerator<ITableRow> rowsEnumerator, ITable table, int level, int currentTableNo, string printBoxInfo, LlBoxType boxType)
        {
            int nResult = 0;
            int tableCount = Core!.LlPrintDbGetRootTableCount();
            DisposableTableRow? row = null;
            try
            {
                // go to the first row of this master table
                if (rowsEnumerator.MoveNext())
                {
                    int progressPercentStep = Convert.ToInt32(100 / tableCount);
                    int processedRowCount = 0;
                    int lastProgress = -1;
                    int rowCount = 0;

                    // only for root-level detect record count
                    if (level == 0 && table.SupportsCount)
                    {
                        rowCount = table.Count;
                    }

                    do
                    {
                        // get the row of this master table
                        try
                        {
                            row = new DisposableTableRow(rowsEnumerator.Current);
                            DefineData(dataSource, row, level);
                        }
                        catch (ArgumentOutOfRangeException)
                        {
                            // the row could not be read: stop processing this table
                            if (row != null)
                            {
                                row.Dispose();
                                row = null;
                            }
                            break; // while: data processing loop
                        }

                        // only for root-level update progress bar
                        if (level == 0 && table.SupportsCount)
                        {
                            int progress = 0;

                            if (rowCount == 0)
                            {
                                // when rowCount is 0, then no rows are available and the progress is 100%
                                progress = 100;
                            }
                            else
                            {
                                progress = progressPercentStep * (currentTableNo - 1) + Convert.ToInt32(((double)processedRowCount / (double)rowCount * progressPercentStep));
                            }

                            if (NotifyProgress != null)
                            {
                                NotifyProgressEventArgs args = new NotifyProgressEventArgs(ref printBoxInfo, progress, NotifyProgressEventType.PrintProgress);
                                OnNotifyProgress(args);
                            }
                            if (progress != lastProgress)
                            {
                                Core.LlPrintSetBoxText(printBoxInfo, progress);
                                lastProgress = progress;
                            }
                        }
                        else if (!table.SupportsCount)
                        {
                            Core.LlPrintSetBoxText(printBoxInfo, 0);
                        }

                        OnAutoDefineNewLine(new AutoDefineNewLineEventArgs(false));

                        // print the current table
                        nResult = Core.LlPrintFields();
                        for (; nResult == LlConst.LL_WRN_REPEAT_DATA; nResult = Core.LlPrintFields())
                        {
                            // new page?
                            OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                            Core.LlPrint();

                            OnAutoDefineNewLine(new AutoDefineNewLineEventArgs(false));
                        }

                        // the last page to print has been exceeded: stop printing this table
                        if (Core.LlPrintGetOption(LlPrintOption.PageIndex) > Core.LlPrintGetOption(LlPrintOption.LastPage))
                        {
                            if (Core != null && AutoDestination == LlPrintMode.PreviewControl)
                            {
                                Core!.LlPrintAbort();
                            }
                            break;
                        }

                        //
                        // check the name of the currently printed table
                        //
                        while (nResult == -996)
                        {
                            if (Core.LlPrintDbGetCurrentTable() == "LLStaticTable") // this is a trick to print normal variables again!!
                            {
                                //
                                // printing fields of the main layout
                                //
                                nResult = Core.LlPrintFields();
                                for (; nResult == LlConst.LL_WRN_REPEAT_DATA; nResult = Core.LlPrintFields())
                                {
                                    // do nothing here, main layout fields can not be separated by pages
                                    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                                    Core.LlPrint();
                                }

                                //
                                // run LlPrintFieldsEnd() to end this table and process remaining pagebreaks
                                //
                                nResult = Core.LlPrintFieldsEnd();
                                for (; nResult == LlConst.LL_WRN_REPEAT_DATA; nResult = Core.LlPrintFieldsEnd())
                                {
                                    // service notifications
                                    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                                    // do nothing here, main layout fields can not be separated by pages
                                }

                                continue;
                            }

                            //
                            // get the current table and continue with printing of this table
                            //
                            ITableRelation? tableRelation = dataSource.GetRelation(Core.LlPrintDbGetCurrentTableRelation());

                            if (tableRelation == null)
                            {
                                LLException.CheckReturn(-55);
                            }

                            IEnumerator<ITableRow>? subTableEnumerator = null;
                            DisposableTable? subTable = null;
                            try
                            {
                                lock (_lockObject)
                                {
                                    // Grab the target table of this relation
                                    if (tableRelation is ICrossProviderTableRelation)
                                    {
                                        subTable = DisposableTable.GetDisposableTable((tableRelation as ICrossProviderTableRelation)!.ResolveChildTable(row));
                                    }
                                    else
                                    {
                                        subTable = DisposableTable.GetDisposableTable(row.GetChildTable(tableRelation));
                                    }

                                    if (subTable != null)
                                    {
                                        //
                                        // get the sortorder for advanced mapping
                                        //
                                        string printableTableSortOrder = Core.LlPrintDbGetCurrentTableSortOrder();

                                        //
                                        // apply the sort order if adavanced mapping is set
                                        //
                                        if (!string.IsNullOrEmpty(printableTableSortOrder))
                                        {
                                            subTable.ApplySort(printableTableSortOrder);
                                        }

                                        // Check sub report filter
                                        CheckAndApplyAdvancedFilter(subTable.Table);

                                        //
                                        // get the enumerator for this sub table
                                        //
                                        subTableEnumerator = subTable.Rows.GetEnumerator();
                                    }
                                }

                                if (subTable != null)
                                {
                                    nResult = PrintInterfaceTable(dataSource, subTableEnumerator!, subTable.Table, level + 1, 0, printBoxInfo, boxType);
                                    continue;
                                }
                                else
                                {
                                    // end detail fields
                                    nResult = Core.LlPrintFieldsEnd();
                                    for (; nResult == LlConst.LL_WRN_REPEAT_DATA; nResult = Core.LlPrintFieldsEnd())
                                    {
                                        // service notifications
                                        OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                                        // do nothing here, main layout fields can not be separated by pages
                                    }
                                }
                            }
                            finally
                            {
                                DisposableTable.TryDispose(ref subTable);
                            }
                        }

                        // continue with the next row
                        ++processedRowCount;
                        row.Dispose();
                        row = null;
                    } while (rowsEnumerator.MoveNext());
                }

                //
                // end printing of the master table
                //
                nResult = Core!.LlPrintFieldsEnd();
                for (; nResult == LlConst.LL_WRN_REPEAT_DATA; nResult = Core.LlPrintFieldsEnd())
                {
                    // service notifications
                    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                    // do nothing here, main layout fields can not be separated by pages
                }

                return nResult;
            }
            finally
            {
                if (row != null)
                {
                    row.Dispose();
                    row = null;
                }
                rowsEnumerator.Dispose();
            }
        }
        #endregion

        #region Data Provider Design
        /// <summary>
        /// This method manages the design part for all relational data providers. It passes the IDbContext passed to ListLabel in DataSource to the LL core and allow the usage during design
        /// time.
        /// </summary>
        /// <param name="dataSource">the data provider instance for this report</param>
        /// <param name="designerTitle">the title for the designer window</param>
        /// <param name="projectType">a flag which type of project should be designed (List &amp; Label, Label or Error Report)</param>
        /// <param name="projectFile">the file name of the project</param>
        /// <param name="showFileSelect">if true, the select file dialog is shown, otherwise the projectFile is sued as the project file</param>
        /// <exception cref="LL_NoData_Exception">thrown if the passed data source holds no table</exception>
        /// <exception cref="LL_NoWebDesigner_Exception">thrown if the code runs in a web application</exception>
        protected virtual void DesignFromRelationalDataSource(IDataProvider dataSource, string designerTitle, LlProject projectType, string projectFile, bool showFileSelect)
        {
            if (dataSource.Tables.Count <= 0)
            {
                throw new LL_NoData_Exception(Core!.LoadString((int)Strings.IDS_NODATA_EXCEPTION));
            }

            if (IsRunningInWebApp())
            {
                throw new LL_NoWebDesigner_Exception("The Designer is not available in web applications. Make sure to deploy predefined projects or a Winforms application for design.");
            }

            _relationsOfCurrentProvider = dataSource.Relations;
            _tablesOfCurrentProvider = dataSource.Tables;

            if (DrilldownAvailable)
            {
                InitDrillDown();
            }
            InitReportParameterPrinting();

            PassDataStructureFromRelationalDataSource(dataSource, true);

            if (!dataSource.SupportsAnyBaseTable)
            {
                Core!.LlSetOption(172, 1);

                if (dataSource is ISupplyBaseTables)
                {
                    ReadOnlyCollection<string> baseTableList = (dataSource as ISupplyBaseTables)!.GetBaseTableList();
                    string script = string.Empty;

                    foreach (string baseTable in baseTableList)
                    {
                        script += baseTable + "\t";
                    }
                    script = script.Remove(script.Length - 1);
                    Core!.LlSetOptionString(52, script);
                }
                else
                {
                    Core!.LlSetOptionString(52, dataSource.Tables[0].TableName);
                }
            }

            string fileName = projectFile;

            // WEB mode detection and handling
            if (!WebDesignerMode)
            {
                if (showFileSelect)
                {
                    Core!.LlSelectFileDlgTitleEx(Core.GetActiveWindow(), designerTitle, projectType, ref fileName);
                }

                if (SaveFilename != null)
                {
                    OnSaveFilename(new SaveFilenameEventArgs(fileName, false));
                }
            }

            projectType &= ~LlProject.CallbackDesigner;

            object? prevPreview = null;
            if (AutoDesignerPreview)
            {
                prevPreview = PreviewControl;
                PreviewControl = "LLDesignerPreview";

                Core!.LlSetOption(LlOption.DesignerPreviewParameter, 1);
                Core!.LlSetOption(LlOption.DesignerExportParameter, 1);
                Core!.LlSetOption(LlOption.DesignerPrintSingleThreaded, 1); //incremental preview does not work otherwise

                DesignerPrintJob += new DesignerPrintJobHandler(AutoDesignerPrintJobHandler);
            }

            try
            {
                Core!.LlDefineLayout(Core.GetActiveWindow(), designerTitle, projectType, fileName);
            }
            finally
            {
                if (AutoDesignerPreview && InplaceDesignerHandle == System.IntPtr.Zero)
                {
                    PreviewControl = prevPreview;
                    DesignerPrintJob -= new DesignerPrintJobHandler(AutoDesignerPrintJobHandler);
                    Core!.LlSetOption(LlOption.DesignerPreviewParameter, 0);
                    Core!.LlSetOption(LlOption.DesignerExportParameter, 0);
                }
                if (InplaceDesignerHandle == System.IntPtr.Zero) // only unset on blocking designer
                {
                    Core!.LlSetOption(172, 0);
                }
            }
        }
        #endregion
        #endregion

        #region Private data structure passing
        internal LlTableOptions GetOptionsForTable(ITable table)
        {
            return (((table.SupportsAdvancedSorting) ? LlTableOptions.SupportsAdvancedSorting : 0) |
                    ((table is IAdvancedFiltering) ? LlTableOptions.SupportsAdvancedFiltering : 0));
        }

        private void CleanUpDataStructure()
        {
            Core!.CleanUpDataStructure();
        }
        #endregion

        #region Native Aggregate Functions

        private NativeAggregateFunction GetNativeAggregateFunctionByName(string name)
        {
            NativeAggregateFunction? cachedNativeAggregateFunction = default(NativeAggregateFunction?);

            lock (_lockForNativeFunctionAggregateCache)
            {
                if (!_nativeAggregateFunctionCache.TryGetValue(name, out cachedNativeAggregateFunction))
                {
                    foreach (NativeAggregateFunction nativeAggregateFunctionValue in Enum.GetValues(typeof(NativeAggregateFunction)))
                    {
                        if (name == _nativeAggregateFunctionPrefix + nativeAggregateFunctionValue.ToString())
                        {
                            cachedNativeAggregateFunction = nativeAggregateFunctionValue;
                            break;
                        }
                    }

                    _nativeAggregateFunctionCache.Add(name, cachedNativeAggregateFunction);
                }
            }

            if (cachedNativeAggregateFunction.HasValue)
            {
                return cachedNativeAggregateFunction.Value;
            }

            throw new ListLabelException("Unknown aggregate function");
        }

        private string LoadString(Strings stringId)
        {
            return Core!.LoadString((int)stringId);
        }

        private void AddDesignerFunction(NativeAggregateFunction function)
        {
            string name = ListLabel._nativeAggregateFunctionPrefix + function.ToString();

            // Don't add twice
            for (int i = 0; i < DesignerFunctions!.Count; i++)
            {
                string designerName;

                DesignerFunctions[i].GetName(out designerName);

                if (designerName == name)
                {
                    return;
                }
            }

            // Add the designer function object
            DesignerFunction functionObject = new DesignerFunction();
            functionObject.GroupName = LoadString(Strings.IDS_NATIVESQLAGGREGATES_GROUPNAME);
            functionObject.MinimalParameters = 1;
            functionObject.MaximumParameters = 3;

            functionObject.FunctionName = name;
            functionObject.Parameter1.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_PARAMETER1_DESCRIPTION);

            functionObject.Parameter2.Type = LlParamType.OptStringCategory | LlParamType.OptStringColumn;
            functionObject.Parameter2.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_PARAMETER2_DESCRIPTION);

            functionObject.Parameter3.Type = LlParamType.Bool;
            functionObject.Parameter3.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_PARAMETER3_DESCRIPTION);

            functionObject.ResultType = LlParamType.Double;

            functionObject.EvaluateFunction += DesignerFunction_EvaluateFunction;
            functionObject.CheckFunctionSyntax += designerFunction_CheckFunctionSyntax;

            switch (function)
            {
                case NativeAggregateFunction.Avg:
                    functionObject.Parameter1.Type = LlParamType.Numeric | LlParamType.Column;
                    functionObject.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_AVG_DESCRIPTION);
                    functionObject.ParameterAutoComplete += designerFunction_ParameterAutoCompleteNumeric;
                    break;

                case NativeAggregateFunction.Count:
                    functionObject.Parameter1.Type = LlParamType.AllTypes | LlParamType.ColumnAll;
                    functionObject.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_COUNT_DESCRIPTION);
                    functionObject.ParameterAutoComplete += designerFunction_ParameterAutoCompleteAllTypes;
                    break;

                case NativeAggregateFunction.Max:
                    functionObject.Parameter1.Type = LlParamType.Numeric | LlParamType.DateTime | LlParamType.Column;
                    functionObject.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_MAX_DESCRIPTION);
                    functionObject.ParameterAutoComplete += designerFunction_ParameterAutoCompleteDateNumeric;
                    break;

                case NativeAggregateFunction.Min:
                    functionObject.Parameter1.Type = LlParamType.Numeric | LlParamType.DateTime | LlParamType.Column;
                    functionObject.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_MIN_DESCRIPTION);
                    functionObject.ParameterAutoComplete += designerFunction_ParameterAutoCompleteDateNumeric;
                    break;

                case NativeAggregateFunction.Sum:
                    functionObject.Parameter1.Type = LlParamType.Numeric | LlParamType.Column;
                    functionObject.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_SUM_DESCRIPTION);
                    functionObject.ParameterAutoComplete += designerFunction_ParameterAutoCompleteNumeric;
                    break;
                case NativeAggregateFunction.StdDevSamp:
                    functionObject.Parameter1.Type = LlParamType.Numeric | LlParamType.Column;
                    functionObject.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_STDDEVSAMP_DESCRIPTION);
                    functionObject.ParameterAutoComplete += designerFunction_ParameterAutoCompleteNumeric;
                    break;

                case NativeAggregateFunction.StdDevPop:
                    functionObject.Parameter1.Type = LlParamType.Numeric | LlParamType.Column;
                    functionObject.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_STDDEVPOP_DESCRIPTION);
                    functionObject.ParameterAutoComplete += designerFunction_ParameterAutoCompleteNumeric;
                    break;

                case NativeAggregateFunction.VarSamp:
                    functionObject.Parameter1.Type = LlParamType.Numeric | LlParamType.Column;
                    functionObject.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_VARSAMP_DESCRIPTION);
                    functionObject.ParameterAutoComplete += designerFunction_ParameterAutoCompleteNumeric;
                    break;

                case NativeAggregateFunction.VarPop:
                    functionObject.Parameter1.Type = LlParamType.Numeric | LlParamType.Column;
                    functionObject.Description = LoadString(Strings.IDS_NATIVESQLAGGREGATES_VARPOP_DESCRIPTION);
                    functionObject.ParameterAutoComplete += designerFunction_ParameterAutoCompleteNumeric;
                    break;
            }

            DesignerFunctions.Add(functionObject);
        }

        private void AddNativeAggregateFunction(IDataProvider dataSource)
        {
            foreach (ITable table in dataSource.Tables)
            {
                if (table is ISupportNativeAggregateFunctions)
                {
                    // Supports at least one: show the designer function
                    foreach (NativeAggregateFunction nativeAggregateFunctionValue in Enum.GetValues(typeof(NativeAggregateFunction)))
                    {
                        if ((table as ISupportNativeAggregateFunctions)!.SupportsNativeAggregateFunction(nativeAggregateFunctionValue))
                        {
                            AddDesignerFunction(nativeAggregateFunctionValue);
                        }
                    }

                    break;
                }
            }
        }
        #endregion
    }
}
