using System;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.ComponentModel.Design;
using System.Xml.Serialization;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime;
using System.Security.Policy;
using System.Security.Permissions;

using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.DesignerExtensions;


namespace evrilix.ListLabel23
{
  /// <summary>
  /// The main component used for printing, designing and exporting.
  /// </summary>
  public partial class ListLabel : Component, IDesignerFunctionEnumeration, IDesignerObjectEnumeration
  {
    /// <summary>
    /// Passes data from an object implementing IDataProvider to an opened table structure.
    /// </summary>
    /// <param name="dataSource">An that implements IDataProvider interface containing data.</param>
    /// <param name="projectFile">Filename of project file (LL or LST) to use. If ListLabel's ProjectFile property is not empty, the value will be overriden.</param>
    /// <param name="showFileSelect">If true, a select dialog is shown if more than one matching project file exists in the directory of projectFile (default: true).</param>
    /// <param name="printMode">One of <see cref="LlPrintMode"/> (default: Preview). If ListLabel's Destination property is not empty, the value will be overriden.</param>
    /// <param name="boxType">One of <see cref="LlBoxType"/> (default: StandardAbort). If ListLabel's BoxType property is not empty, the value will be overriden. *Box types other than None break thorough parallel task handling.</param>
    /// <param name="windowHandle"></param>
    /// <param name="dialogTitle"></param>
    /// <param name="showPrintOptions"></param>
    /// <param name="tempPath"></param>
    protected virtual void PrintReportFromRelationalDataSourceNewMode(IDataProvider dataSource, string projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IntPtr windowHandle, string dialogTitle, bool showPrintOptions, string tempPath)
    {
     //
      // Check if we have any data
      //
      if (dataSource.Tables.Count <= 0)
        throw new LL_NoData_Exception(Core.LoadString(33527));
      
      // If we have an options object, use those settings instead.
      if (Core.Options != null)
      {
        // Options override every argument, and the Destination and BoxType from the options win
        // even when they are empty, so callers with options set cannot change these values through
        // the parameters.
        projectFile = Core.Options.ProjectFile;
        showFileSelect = Core.Options.ShowFileSelect;
        showPrintOptions = Core.Options.ShowPrintOptions;
        printMode = Core.Options.Destination;
        boxType = Core.Options.BoxType;
      }

      //
      // Purge the preview control... we cannot keep a persistent link, because we don't own the file and
      // have no idea how long we have to hold the file open
      //
      if (!(Core.Options is DrilldownPrintJobOptions) && (printMode == LlPrintMode.PreviewControl))
      {
        // A drilldown job is excluded so that it does not clear the preview file that its parent
        // job is still showing.
        ListLabelPreviewControl lpc = PreviewControl as ListLabelPreviewControl;
        if (lpc != null && !String.IsNullOrEmpty(lpc.FileName))
          lpc.FileName = String.Empty;
      }

      //
      // Save mode for later user
      //
      var previewModePreview = (printMode == LlPrintMode.Preview);
      // IncrementalPreview may be changed during printing, so its value from before the job is
      // saved here and restored after a preview control job.
      var previewModeIncremental = IncrementalPreview;

      // A drilldown job prints from the data source carried in its options and ignores the
      // argument. Drill-down state is only initialised for top-level jobs, so a drilldown job does
      // not reset the state of its parent.
      if (Core.Options is DrilldownPrintJobOptions)
      {
        dataSource = (Core.Options as DrilldownPrintJobOptions).DataSource;
      }
      else
      {
        InitDrillDown();
      }

      // needs to be done here to let the options take priority
      InitReportParameterPrinting();

      //
      // Print with predefined structure
      //
      InitPrintingFromRelationalDataSource(dataSource, projectFile, showFileSelect, printMode, dialogTitle, tempPath, LlProject.List);
      // InitPrintingFromRelationalDataSource may resolve a different file, for example after the
      // file select dialog, so from here on the pending file name is the one used, including for
      // the default preview file name below.
      projectFile = Core.FileNamePendingPrint;
      PassDataStructureFromRelationalDataSource(dataSource, false);

      // Only a provider whose first table supports counting can report real progress. Without a
      // count the standard progress boxes cannot show a percentage, so they are swapped for a
      // marquee box. An empty table list also counts as "not a provider".
      var isAProvider = (_tablesOfCurrentProvider.Count > 0 && _tablesOfCurrentProvider[0].SupportsCount);
      if (!isAProvider)
      {
        // Only the standard box variants are replaced. None and any other box type are kept as
        // passed.
        if (boxType == LlBoxType.Standard ||
            boxType == LlBoxType.StandardNoTitle ||
            boxType == LlBoxType.StandardAbort)
        {
          boxType = LlBoxType.Marquee;
        }
      }

      // No box type to avoid int handle problems with custom job managers in Web mode.
      LlBoxType useBoxtype = boxType;
      // In a web application no box is shown whatever boxType says. The boxType value is still
      // kept for the progress logic above.
      if (IsRunningInWebApp())
        useBoxtype = LlBoxType.None;

      // Start print object
      Core.LlPrintWithBoxStart(LlProject.List, Core.FileNamePendingPrint, printMode, useBoxtype, Core.GetActiveWindow(), dialogTitle);

      // define print options 
      OnDefinePrintOptions(EventArgs.Empty);

      //
      // Set export options according to selected print mode (non-BC behavior)
      //
      if ((printMode == LlPrintMode.Export) ||
          (printMode == LlPrintMode.Preview) ||
          (printMode == LlPrintMode.PreviewControl))
      {
        // Export options are only set for modes that produce a file or preview. Plain printer
        // output keeps whatever the host set.
        SetExportOptions(printMode);
      }


      //
      // Get optional file name for preview
      //  
      string previewFileName = Core.LlGetOptionString(LlOptionString.PreviewFileName);

      //
      // Get optional file format for direct export
      //  
      string exportFileFormat = null;
      bool suppressDialog = false;
      // A designer job can fix the export format and skip the dialog. A triggered job always runs
      // quietly to the export path and file given in its options.
      if (Core.Options is DesignerPrintJobOptions)
      {
        var options = Core.Options as DesignerPrintJobOptions;
        exportFileFormat = options.FixedExportFormat;
        suppressDialog = options.SuppressDialog;
      }
      else if (Core.Options is TriggeredPrintJobOptions)
      {
        var options = Core.Options as TriggeredPrintJobOptions;
        exportFileFormat = options.ExportFormat;
        suppressDialog = true;
        // These export parameters are keyed by the export format, so they must be set before that
        // format is chosen as the export target below.
        Core.LlXSetParameter(LlExtensionType.Export, exportFileFormat, "Export.Path", options.ExportPath);
        Core.LlXSetParameter(LlExtensionType.Export, exportFileFormat, "Export.File", options.ExportFile);
        Core.LlXSetParameter(LlExtensionType.Export, exportFileFormat, "Export.Quiet", "1");
        // The option number 259 is kept as it stands; it is set only for triggered jobs.
        Core.LlSetOption(259, 1);
      }

      // With no format given, the export target chosen by the host or the dialog is left
      // unchanged.
      if (!String.IsNullOrEmpty(exportFileFormat))
        Core.LlPrintSetOptionString(LlPrintOptionString.Export, exportFileFormat);

      //
      // Call print options dialog
      //
      if (!suppressDialog)
      {
        // The options dialog is never shown in a web application, because there is no desktop to
        // show it on.
        if (showPrintOptions && !IsRunningInWebApp())
        {
          // Limits the copies setting in the dialog to printer copies before the dialog opens.
          Core.LlPrintSetOption(LlPrintOption.Dialog_OnlyPrinterCopies, 1);
          Core.LlPrintOptionsDialog(Core.GetActiveWindow(), dialogTitle);
          // Update in case destination changed
          if (printMode != LlPrintMode.PreviewControl) // In preview control mode we get always printmode = preview from our end - so don't overwrite that with LL_PREVIEW mode
            previewModePreview = (Core.LlPrintGetOption(LlPrintOption.Dialog_Destination) == DialogDestinationPreview);
        }
      }

      //
      // Display print box
      //
      string printerName = string.Empty;
      string printerPort = string.Empty;

      Core.LlPrintGetPrinterInfo(ref printerName, ref printerPort);

      string boxText;
      // The dialog title is used as the box text when one is given; otherwise the printer name is
      // shown.
      if (String.IsNullOrEmpty(dialogTitle))
      {
        boxText = printerName;
      }
      else
      {
        boxText = dialogTitle;
      }

      // The progress event only fires for countable providers, at 0 before printing and at 100
      // after. It gets boxText by reference, so a handler can change the text before it is set on
      // the box.
      if (isAProvider && NotifyProgress != null)
      {
        var eventData = new NotifyProgressEventArgs(ref boxText, 0, NotifyProgressEventType.PrintProgress);
        OnNotifyProgress(eventData);
      }

      Core.LlPrintSetBoxText(boxText, 0);

      // 1st define of variables
      OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));

      //
      // Start printing work
      //
      try
      {
        // Pages are fed until LlPrint reports no further page is needed or the page index passes
        // the last page, so a page range set in the options dialog ends the loop early. Each extra
        // pass raises AutoDefineNewPage again so variables are redefined for the next page.
        while (!Core.LlPrint() && Core.LlPrintGetOption(LlPrintOption.PageIndex) <= Core.LlPrintGetOption(LlPrintOption.LastPage))
        {
          OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false)); // Next Define
        }
      }
      catch (LL_CannotCreateTempFile_Exception)
      {
        // The new exception only carries a message about file rights; the details of the original
        // exception are not passed on.
        throw new LL_CannotCreateTempFile_Exception("No sufficient rights to create a file. When printing to export, make sure you have assigned sufficient rights to Export.Path and Export.File");
      }

      if (isAProvider && NotifyProgress != null)
      {
        var eventData = new NotifyProgressEventArgs(ref boxText, 100, NotifyProgressEventType.PrintProgress);
        OnNotifyProgress(eventData);
      }

      //
      // End print object
      //
      Core.LlPrintEnd(0);

      //
      // UseOptions
      //
      if (string.IsNullOrEmpty(previewFileName))
        previewFileName = System.IO.Path.ChangeExtension(projectFile, ".ll");

      // Only the file name is kept and it is placed in tempPath. For example, "C:\r\inv.ll" with
      // tempPath "D:\t" becomes "D:\t\inv.ll".
      if (!string.IsNullOrEmpty(tempPath))
      {
        // If we preview to a temp folder, we need to have our final pages in that folder
        string fileName = Path.GetFileName(previewFileName);
        previewFileName = Path.Combine(tempPath, fileName);
      }

      //
      // Show preview only if requested
      // 
      if (previewModePreview)
      {
        //
        // Do the view
        //
        Core.LlPreviewDisplay(previewFileName, string.Empty, Core.GetActiveWindow());
        // The preview files are deleted once the blocking preview window returns, so they are not
        // kept after standalone previewing.
        Core.LlPreviewDeleteFiles(previewFileName, string.Empty);
      }

      // If incremental preview was still on, the pages have already reached the control, so the
      // file is only handed over when it is off.
      if (printMode == LlPrintMode.PreviewControl && !IncrementalPreview)
      {
        IncrementalPreview = previewModeIncremental;

        // The preview file is marked for deletion and given to whichever preview type the control
        // is. Every cast is checked, so a control of any other type is left untouched.
        if (PreviewControl != null)
        {
          PrintPreviewControl ppc = PreviewControl as PrintPreviewControl;
          if (ppc != null)
          {
            ppc.Document = new ListLabelDocument(new PreviewFile(previewFileName, willBeDeleted: true));
          }
          PrintPreviewDialog ppd = PreviewControl as PrintPreviewDialog;
          if (ppd != null)
          {
            ppd.Document = new ListLabelDocument(new PreviewFile(previewFileName, willBeDeleted: true));
          }
          ListLabelDocument lll = PreviewControl as ListLabelDocument;
          if (lll != null)
          {
            lll.PreviewFile = new PreviewFile(previewFileName, willBeDeleted: true);
          }
          ListLabelPreviewControl llpc = PreviewControl as ListLabelPreviewControl;
          if (llpc != null)
          {
            llpc.FileName = previewFileName;
          }
        }
      }
    }

    internal LlCallbackHandler GetCallback()
    {
      return _callbackHandler;
    }

    internal int OpenDesigners { get; set; }

    protected Dictionary<int, LlCore> CorePerThread
    {
      get { return _corePerThread; }
    }

    #region ListLabel

    /// <summary>
    /// This event will be called when a field is declared in the databound mode. The parameters are supplied By Reference so that they could be modified.
    /// </summary>
    [Description("This event will be called when a field is declared in the databound mode. The parameters are supplied By Reference so that they could be modified.")]
    [LlCategory("Data")]
    public event AutoDefineElementHandler AutoDefineField;
    /// <summary>
    /// This event will be called when a variable is declared in the databound mode. The parameters are supplied By Reference so that they could be modified.
    /// </summary>
    [Description("This event will be called when a variable is declared in the databound mode. The parameters are supplied By Reference so that they could be modified.")]
    [LlCategory("Data")]
    public event AutoDefineElementHandler AutoDefineVariable;
    /// <summary>
    /// Will be called when a new table line is about to begin in the databound mode. Useful to define additional fields that could even be virtual (not from the database).
    /// </summary>
    [Description("Will be called when a new table line is about to begin in the databound mode. Useful to define additional fields that could even be virtual (not from the database).")]
    [LlCategory("Data")]
    public event AutoDefineNewLineHandler AutoDefineNewLine;
    /// <summary>
    /// Will be called when a new page is about to begin in the databound mode. Useful to define additional variables that could even be virtual (not from the database).
    /// </summary>
    [Description("Will be called when a new page is about to begin in the databound mode. Useful to define additional variables that could even be virtual (not from the database).")]
    [LlCategory("Data")]
    public event AutoDefineNewPageHandler AutoDefineNewPage;
    /// <summary>
    /// Will be called when a sort order is declared in the databound mode. Useful to suppress the table.
    /// </summary>
    [Description("Will be called when a sort order is declared in the databound mode. Useful to suppress the table.")]
    [LlCategory("Data")]
    public event AutoDefineDataItemHandler AutoDefineTable;
    /// <summary>
    /// Will be called when a sort order is declared in the databound mode. Useful to suppress the sort order.
    /// </summary>
    [Description("Will be called when a sort order is declared in the databound mode. Useful to suppress the sort order.")]
    [LlCategory("Data")]
    public event AutoDefineDataItemHandler AutoDefineTableSortOrder;
    /// <summary>
    /// Will be called when a data relation is declared in the databound mode. Useful to suppress the relation.
    /// </summary>
    [Description("Will be called when a data relation is declared in the databound mode. Useful to suppress the relation.")]
    [LlCategory("Data")]
    public event AutoDefineDataItemHandler AutoDefineTableRelation;
    /// <summary>
    /// This event is called by the methods Print or Design if no DataSource is assigned. All variables should be defined here.
    /// </summary>
    [Description("This event is called by the methods Print or Design if no DataSource is assigned. All variables should be defined here.")]
    [Obsolete("This event is only available for compatibility reasons. It will likely be renamed or removed in future versions. Use DataBinding instead.")]
    [LlCategory("Print & Design methods")]
    [Browsable(false)]
    public event DefineVariablesHandler DefineVariables;
    /// <summary>
    /// This event is called by the methods Print or Design if no DataSource is assigned for list typed projects. All fields should be defined here.
    /// </summary>
    [Description("This event is called by the methods Print or Design if no DataSource is assigned for list typed projects. All fields should be defined here.")]
    [Obsolete("This event is only available for compatibility reasons. It will likely be renamed or removed in future versions. Use DataBinding instead.")]
    [LlCategory("Print & Design methods")]
    [Browsable(false)]
    public event DefineFieldsHandler DefineFields;
    /// <summary>
    /// This event is called by the methods Print or Design for allowing any Options to be set after LlPrint[WithBox]Start.
    /// </summary>
    [Description("This event is called by the methods Print or Design for allowing any Options to be set after LlPrint[WithBox]Start.")]
    [LlCategory("Print & Design methods")]
    public event DefinePrintOptionsHandler DefinePrintOptions;
    /// <summary>
    /// This event can be used to provide an external help system.
    /// </summary>
    [Description("This event can be used to provide an external help system.")]
    [LlCategory("Designer")]
    public event ShowHelpHandler ShowHelp;
    /// <summary>
    /// This event can be used by the application to control which menu items and buttons are available in the Designer. The event is called when a menu is changed.
    /// </summary>
    [Description("This event can be used by the application to control which menu items and buttons are available in the Designer. The event is called when a menu is changed.")]
    [LlCategory("Designer")]
    public event EnableMenuHandler EnableMenu;
    /// <summary>
    /// This event can be used by the application to disable menu items and toolbar buttons. It is called whenever a menu is created.
    /// </summary>
    [Description("This event can be used by the application to disable menu items and toolbar buttons. It is called whenever a menu is created.")]
    [LlCategory("Designer")]
    public event ModifyMenuHandler ModifyMenu;
    /// <summary>
    /// This event can be used by the application to modify the page metafiles created by print.
    /// </summary>
    [Description("This event can be used by the application to modify the page metafiles created by print.")]
    [LlCategory("Designer")]
    [Browsable(false)]
    public event EventHandler<ModifyMetafileEventArgs> ModifyMetafile;
    /// <summary>
    /// This event can be used by the application to modify the preview file name for each part of a compound preview that is created via LlPrintResetProjectState(). This enables a selective splitting.
    /// </summary>
    [Description("This event can be used by the application to modify the preview file name for each part of a compound preview that is created via LlPrintResetProjectState(). This enables a selective splitting.")]
    [LlCategory("Designer")]
    [Browsable(false)]
    public event EventHandler<QueryFileNameForExportJobEventArgs> QueryFileNameForExportJob;
    /// <summary>
    /// This event can be used to save the page metafiles created by print.
    /// </summary>
    [Description("This event can be used to save the page metafiles created by print.")]
    [LlCategory("Designer")]
    [Browsable(false)]
    public event EventHandler<NotifyEmfPageEventArgs> NotifyMetafilePage;
    /// <summary>
    /// This event is triggered, if a menu item or toolbar button was clicked in the Designer.
    /// </summary>
    [Description("This event is triggered, if a menu item or toolbar button was clicked in the Designer.")]
    [LlCategory("Designer")]
    public event SelectMenuHandler SelectMenu;
    /// <summary>
    /// This event is used to query the status of the toolbar buttons in the stand alone real data preview.
    /// </summary>
    [Description("This event is used to query the status of the toolbar buttons in the stand alone real data preview.")]
    [LlCategory("Preview")]
    [Obsolete("This event will be removed in future versions. It is not supported anymore in Ribbon UI mode. Use LL.Core.LlViewerProhibitAction() instead.")]
    public event ViewerButtonStateHandler ViewerButtonState;
    /// <summary>
    /// This event is called if a button was clicked in the stand alone real data preview.
    /// </summary>
    [Description("This event is called if a button was clicked in the stand alone real data preview.")]
    [LlCategory("Preview")]
    public event ViewerButtonClickedHandler ViewerButtonClicked;
    /// <summary>
    /// This event can be used by the application to provide description texts for a variable or field.
    /// </summary>
    [Description("This event can be used by the application to provide description texts for a variable or field.")]
    [LlCategory("Designer")]
    public event VariableHelpTextHandler VariableHelpText;
    /// <summary>
    /// This event is called if an expression error was detected within a project.
    /// </summary>
    [Description("This event is called if an expression error was detected within a project.")]
    [LlCategory("Print")]
    public event ExpressionErrorHandler ExpressionError;
    /// <summary>
    /// This event is called if the last record passed was not printed because it did not match the filter condition.
    /// </summary>
    [Description("This event is called if the last record passed was not printed because it did not match the filter condition.")]
    [LlCategory("Print")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public event FailsFilterHandler FailsFilter;
    /// <summary>
    /// This event allows the host application to modify the printer DC.
    /// </summary>
    [Description("This event allows the host application to modify the printer DC.")]
    [LlCategory("Print")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public event ChangeDCPropertiesCreateHandler ChangeDCPropertiesCreate;
    /// <summary>
    /// This event allows the host application to modify the printer DC.
    /// </summary>
    [Description("This event allows the host application to modify the printer DC.")]
    [LlCategory("Print")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public event ChangeDCPropertiesPageHandler ChangeDCPropertiesPage;
    /// <summary>
    /// This event allows the host application to modify the printer DC.
    /// </summary>
    [Description("This event allows the host application to modify the printer DC.")]
    [LlCategory("Print")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public event ChangeDCPropertiesDocHandler ChangeDCPropertiesDoc;
    /// <summary>
    /// An event indicating that a possibly time consuming operation with the objects will be performed.
    /// </summary>
    [Description("An event indicating that a possibly time consuming operation with the objects will be performed.")]
    [LlCategory("Designer")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public event InfoMeterHandler InfoMeter;
    /// <summary>
    /// This event can be used to modify the colouring of table lines, e.g. colour every second line. It is triggered if the property TableColoring is set to COLORING_PROGRAM or COLORING_DONTCARE.
    /// </summary>
    [Description("This event can be used to modify the colouring of table lines, e.g. colour every second line. It is triggered if the property TableColoring is set to COLORING_PROGRAM or COLORING_DONTCARE.")]
    [LlCategory("Print")]
    public event DrawTableLineHandler DrawTableLine;
    /// <summary>
    /// This event can be used to modify the colouring of table fields. It is triggered if TableColoring is set to COLORING_PROGRAM or COLORING_DONTCARE.
    /// </summary>
    [Description("This event can be used to modify the colouring of table fields. It is triggered if TableColoring is set to COLORING_PROGRAM or COLORING_DONTCARE.")]
    [LlCategory("Print")]
    public event DrawTableFieldHandler DrawTableField;
    /// <summary>
    /// This event can be used by the application to provide additional drawings on label- or card-projects. Important: No method resulting in output (e.g. LlPrint) may be called within the event.
    /// </summary>
    [Description("This event can be used by the application to provide additional drawings on label- or card-projects. Important: No method resulting in output (e.g. LlPrint) may be called within the event.")]
    [LlCategory("Print")]
    public event DrawProjectHandler DrawProject;
    /// <summary>
    /// This event can be used by the application to provide additional drawings on a page.
    /// </summary>
    [Description("This event can be used by the application to provide additional drawings on a page.")]
    [LlCategory("Print")]
    public event DrawPageHandler DrawPage;
    /// <summary>
    /// This event can be used by the application to influence the output of a certain object. The application itself can draw into the object rectangle or hide the object. Important: No method resulting in output (e.g. LlPrint) may be called within the event. 
    /// </summary>
    [Description("This event can be used by the application to influence the output of a certain object. The application itself can draw into the object rectangle or hide the object. Important: No method resulting in output (e.g. LlPrint) may be called within the event. ")]
    [LlCategory("Print")]
    public event DrawObjectHandler DrawObject;
    /// <summary>
    /// This event allows the application to provide one or two device contexts to use with the Designer and for printing.
    /// </summary>
    [Description("This event allows the application to provide one or two device contexts to use with the Designer and for printing.")]
    [LlCategory("Print")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public event HostPrinterHandler HostPrinter;
    /// <summary>
    /// Asks the application for the interpretation of the contents of the function External$ in an expression.
    /// </summary>
    [Description("Asks the application for the interpretation of the contents of the function External$ in an expression.")]
    [LlCategory("Print")]
    public event EvaluateHandler Evaluate;
    /// <summary>
    /// This event asks the program to provide an object specific dialog for an user object. This dialog should provide settings for the object parameters. It is only called for variables/fields declared as LL_DRAWING_USEROBJ_DLG. Important: No method resulting in output (e.g. LlPrint) may be called within the event.
    /// </summary>
    [Description("This event asks the program to provide an object specific dialog for an user object. This dialog should provide settings for the object parameters. It is only called for variables/fields declared as LL_DRAWING_USEROBJ_DLG. Important: No method resulting in output (e.g. LlPrint) may be called within the event.")]
    [Category("Designer")]
    [Obsolete("Use a DesignerObject for this purpose - it offers a much richer UI and ways to add properties." +
        "The EditUserObject event might be removed in one of the following major versions.")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public event EditUserObjectHandler EditUserObject;
    /// <summary>
    /// This event is called to provide drawing routines for an user object. Important: No method resulting in output (e.g. LlPrint) may be called within the event.
    /// </summary>
    [Description("This event is called to provide drawing routines for an user object. Important: No method resulting in output (e.g. LlPrint) may be called within the event.")]
    [Obsolete("Use a DesignerObject for this purpose - it offers a much richer UI and ways to add properties. " +
        "The DrawUserObject event might be removed in one of the following major versions.")]
    [LlCategory("Print")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public event DrawUserObjectHandler DrawUserObject;
    /// <summary>
    /// This event informs the application about the progress of the print job. For status codes, see JOB_STATUS_XXX constants in the Windows API documentation.
    /// </summary>
    [Description("This event informs the application about the progress of the print job. For status codes, see JOB_STATUS_XXX constants in the Windows API documentation.")]
    [LlCategory("Print")]
    public event PrintJobInfoHandler PrintJobInfo;
    /// <summary>
    /// This event is called if a project file is stored in the Designer.
    /// </summary>
    [Description("This event is called if a project file is stored in the Designer.")]
    [LlCategory("Designer")]
    public event SaveFilenameHandler SaveFilename;
    /// <summary>
    /// This event is called whenever the progress information is updated in databound mode.
    /// </summary>
    [Description("This event is called whenever the progress information is updated in databound mode.")]
    [LlCategory("Print")]
    public event NotifyProgressHandler NotifyProgress;
    /// <summary>
    /// This event is called whenever a project is loaded in the Designer.
    /// </summary>
    [Description("This event is called whenever a project is loaded in the Designer.")]
    [LlCategory("Designer")]
    public event ProjectLoadedHandler ProjectLoaded;
    /// <summary>
    /// This event is used to provide printing events for the Designer.
    /// </summary>
    [Description("This event is used to provide printing events for the Designer.")]
    [LlCategory("Designer")]
    public event DesignerPrintJobHandler DesignerPrintJob;
    /// <summary>
    /// This event is triggered whenever an inplace Designer window is closed and can be used for cleanup.
    /// </summary>
    [Description("This event is triggered whenever an inplace Designer window is closed and can be used for cleanup.")]
    [LlCategory("Designer")]
    internal event EventHandler<EventArgs> InplaceDesignerClosed;
    /// <summary>
    /// This event is triggered after printing has finished or was aborted.
    /// </summary>
    [Description("This event is triggered after printing has finished or was aborted.")]
    [LlCategory("Designer")]
    public event EventHandler<EventArgs> PrintingFinished;
    /// <summary>
    /// This event is triggered after all report parameters have been prepared. The available choices may be retrieved, and the parameter values may be changed in this event by using the DOM.
    /// </summary>
    [Description("This event is triggered after all report parameters have been prepared. The available choices may be retrieved, and the parameter values may be changed in this event by using the DOM.")]
    [LlCategory("Print")]
    public event EventHandler<ReportParametersCollectedEventArgs> ReportParametersCollected;
    /// <summary>
    /// This event is triggered after all report parameters have been collected and the user has confirmed the selected values.
    /// </summary>
    [Description("This event is triggered after all report parameters have been collected and the user has confirmed the selected values.")]
    [LlCategory("Print")]
    public event EventHandler<ReportParametersCollectedEventArgs> ReportParametersCollectionFinished;
    /// <summary>
    /// This event is triggered after a page is exported.
    /// </summary>
    [Description("This event is triggered after a page is exported.")]
    [LlCategory("Print")]
    public event EventHandler<PageExportedEventArgs> PageExported;
    /// <summary>
    /// This event is triggered after possible post processing of exported pages is finished.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public event EventHandler<PageExportFinishedEventArgs> PageExportFinished;
    /// <summary>
    /// This event is triggered when hovering or clicking on a link in the preview.
    /// </summary>
    [Description("This event is triggered when hovering or clicking on a link in the preview.")]
    [LlCategory("Print")]
    public event EventHandler<HyperLinkClickedEventArgs> HandleHyperlinkAction;
    /// <summary>
    /// This event is triggered when some report state needs to be saved.
    /// </summary>
    [Description("This event is triggered when some report state needs to be saved.")]
    [LlCategory("Print")]
    public event EventHandler<ReportStateItemEventArgs> SaveReportStateItem;
    /// <summary>
    /// This event is triggered when some report state needs to be restored.
    /// </summary>
    [Description("This event is triggered when some report state needs to be restored.")]
    [LlCategory("Print")]
    public event EventHandler<ReportStateItemEventArgs> RestoreReportStateItem;
    /// <summary>
    /// This event is triggered to prevent that a LL Function is called from another thread than it was created from.
    /// </summary>
    [Description("This event is triggered to prevent that a LL Function is called from another thread than it was created from.")]
    [LlCategory("Designer")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public event EventHandler<TriggeredJobInUIThreadEventArgs> TriggeredJobInUIThread;
    /// <summary>
    /// This event is called when the designer needs a value from variable which has been registered with LL_DELAYEDVALUE.
    /// </summary>
    [Description("This event is called when the designer needs a value from variable which has been registered with LL_DELAYEDVALUE.")]
    [LlCategory("Designer")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public event EventHandler<DelayedValueEventArgs> DelayedValue;
    /// <summary>
    /// This event is called when the viewer control is printing from the dialog.
    /// </summary>
    [Description("This event is called when the viewer control is printing from the dialog.")]
    [LlCategory("Print")]
    public event EventHandler<ViewerPrintEventArgs> ViewerPrint;
    /// <summary>
    /// This event is called when the designer window is created.
    /// </summary>
    [Description("This event is called when the designer window is created.")]
    [LlCategory("Designer")]
    public event EventHandler<NotifyFrameHandleEventArgs> NotifyFrameHandle;
    /// <summary>
    /// This event is called when a (new) datastructure for a data provides is needed.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public event EventHandler<DefineDatastructureEventArgs> DefineDatastructure;
    /// <summary>
    /// This event is called when a (new) datastructure for a data provides is needed.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public event EventHandler<QueryObjectLoadAllowedEventArgs> QueryObjectLoadAllowed;
    /// <summary>
    /// This event is called when data is about to assigned to a report in ShowFileSelectOnly mode to allow automatic exchange of datasources with the same structure.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public event EventHandler<QueryFileNameReplacementEventArgs> QueryFileNameReplacement;
    /// <summary>
    /// This event is called after project loading process is finished.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public event EventHandler<BeforeProjectImportEventArgs> BeforeProjectImport;
    /// <summary>
    /// This event is called when certain actions (print, export, fax, mail) have been executed in the preview window.
    /// </summary>
    [Description("This event is called when certain actions (print, export, fax, mail) have been executed in the preview window.")]
    public event EventHandler<ViewerActionResultEventArgs> ViewerActionResult;

    #endregion


    #region Private members

    private object _lockObject = new object();

    /// <summary>
    /// This caches lookups, including null results, so a name that does not resolve is not looked
    /// up again.
    /// </summary>
    private Dictionary<string, NativeAggregateFunction?> _nativeAggregateFunctionCache = new Dictionary<string, NativeAggregateFunction?>(); // caching...

    private string lastId = "1";

    internal Dictionary<string, string> _originalRelationQualifiersDictionary = new Dictionary<string, string>();


    /// <summary>
    /// Stores references to .NET object used by LL.
    /// </summary>
    internal Hashtable _userObjects = new Hashtable();
    /// <summary>
    /// Stores references to dialog boxes used with .NET objects by LL.
    /// </summary>
    internal Hashtable _userObjectsDialogs = new Hashtable();

    private string _licensingInfo = string.Empty;
    private string _projectPassword = string.Empty;
    private LlLanguage _language = LlLanguage.Default;
    private int _maxRTFVersion = 1025;
    private LlDialogBitmapButton _dialogButtons = LlDialogBitmapButton.Without_Bitmaps;
    private LlDialogMode _dialogMode = LlDialogMode.Office2003;

    /// <summary>
    /// Cores are kept by thread id. Access to this dictionary is meant to hold _lockForCoreList.
    /// </summary>
    private Dictionary<int, LlCore> _corePerThread = new Dictionary<int, LlCore>();
    private object _lockForCoreList = new object();

    private IntPtr _registeredDebugSinkHandle = IntPtr.Zero;
    private List<string> _filesToDelete = new List<string>();
    private IntPtr _currentInterface = IntPtr.Zero;
    private List<IDisposable> _childList = new List<IDisposable>();
    private Dictionary<string, ITable> _tableCacheForTranslateFilterSyntax = new Dictionary<string, ITable>();
    private IntPtr _varHelpText = IntPtr.Zero;
    /// <summary>
    /// Triggered print jobs are stored by a string key.
    /// </summary>
    internal Dictionary<string, TriggeredPrintJobInfo> TriggeredPrintJobInfos = new Dictionary<string, TriggeredPrintJobInfo>();
    /// <summary>
    /// Job handles are pushed and popped in last-in, first-out order when print jobs run in
    /// single-threaded mode.
    /// </summary>
    internal Stack<int> RunningPrintJobsInSingleThreadedMode = new Stack<int>();

    private string m_DataMember = string.Empty;
    private string m_AutoProjectFile = string.Empty;
    private LlPrintMode m_AutoDestination = LlPrintMode.Export;
    private string m_AutoDialogTitle = string.Empty;
    private string m_sLastProjectFile = string.Empty;
    private LlBoxType m_AutoBoxType = LlBoxType.StandardAbort;
    private LlAutoMasterMode m_AutoMasterMode = LlAutoMasterMode.AsFields;
    private LlProject m_AutoProjectType = LlProject.List;
    private bool m_AutoFileAlsoNew = true;
    private bool m_AutoShowPrintOptions = true;
    private bool m_AutoShowSelectFile = true;
    private bool autoDesignerPreview = true;

    #endregion

    #region Constructors / Destructor

    /// <summary>
    /// Initializes a new instance of the ListLabel class.
    /// </summary>
    public ListLabel(System.ComponentModel.IContainer container)
    {
      // Init runs before the component is added, so the container only ever receives a fully set
      // up instance.
      Init(_language, null, true, null, null);
      container.Add(this);
    }

    /// <summary>
    /// Initializes a new instance of the ListLabel class.
    /// </summary>
    public ListLabel()
    {
      Init(_language, null, true, null, null);
    }


    public ListLabel(ILlLogger logger)
    {
      Init(_language, null, true, null, logger);
    }

    /// <summary>
    /// Initializes a new instance of the ListLabel class.
    /// </summary>
    public ListLabel(LlLanguage language, ILlLogger logger)
    {
      Init(language, null, true, null, logger);
    }

    /// <summary>
    /// Initializes a new instance of the ListLabel class using the selected language.
    /// </summary>
    /// <param name="language">The language for metafile templates.</param>
    public ListLabel(LlLanguage language)
    {
      Init(language, null, true, null, null);
    }

    /// <summary>
    /// Initializes a new instance of the ListLabel class using the selected language.
    /// </summary>
    /// <param name="language">The language for metafile templates.</param>
    /// <param name="enableCallbacks">Set false to supress callbacks e.g. for reading metafiles before Print.</param>
    public ListLabel(LlLanguage language, bool enableCallbacks)
    {
      Init(language, null, enableCallbacks, null, null);
    }

    /// <summary>
    /// Initializes a new instance of the ListLabel class using the selected language.
    /// </summary>
    /// <param name="language">The language for metafile templates.</param>
    /// <param name="enableCallbacks">Set false to supress callbacks e.g. for reading metafiles before Print.</param>
    /// <param name="debugLogFilePath">Specify a file path that should be used to output debug information to. null or empty will disable debug output.</param>
    public ListLabel(LlLanguage language, bool enableCallbacks, string debugLogFilePath)
    {
      Init(language, null, enableCallbacks, debugLogFilePath, null);
    }

    /// <summary>
    /// Initializes a new instance of the ListLabel class using the selected culture.
    /// </summary>
    /// <param name="culture">The culture to use for both date and number formats when parsing metafiles.</param>
    public ListLabel(CultureInfo culture)
    {
      Init(LlLanguage.Default, culture, true, null, null);
    }

    /// <summary>
    /// Initializes a new instance of the ListLabel class using the selected language.
    /// </summary>
    /// <param name="culture">The culture to use for both date and number formats when parsing metafiles.</param>
    /// <param name="enableCallbacks">Set false to supress callbacks e.g. for reading metafiles before Print.</param>
    public ListLabel(CultureInfo culture, bool enableCallbacks)
    {
      Init(LlLanguage.Default, culture, enableCallbacks, null, null);
    }

    /// <summary>
    /// Initializes a new instance of the ListLabel class using the selected language.
    /// </summary>
    /// <param name="culture">The culture to use for both date and number formats when parsing metafiles.</param>
    /// <param name="enableCallbacks">Set false to supress callbacks e.g. for reading metafiles before Print.</param>
    /// <param name="debugLogFilePath">Specify a file path that should be used to output debug information to. null or empty will disable debug output.</param>
    public ListLabel(CultureInfo culture, bool enableCallbacks, string debugLogFilePath)
    {
      Init(LlLanguage.Default, culture, enableCallbacks, debugLogFilePath, null);
    }


    /// <summary>
    /// For internal use only.
    /// </summary>
    /// <param name="jobHandle"></param>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public ListLabel(int jobHandle)
    {
      _logger = new LoggingHelper.LlCoreDebugSink2LoggerAdapter(this);
      _logger.Info(LogCategory.Net, "> ListLabel({0})", jobHandle);

      _core = new LlCore(this, jobHandle);
      // The creating thread is recorded so that calls from other threads can be told apart from
      // calls on the thread that owns the job.
      _creatingThreadId = GetCurrentThreadId();

      _designerFunctions = new DesignerFunctionCollection();
      _designerObjects = new DesignerObjectCollection();
      _designerActions = new DesignerActionCollection();

      _logger.Info(LogCategory.Net, "< ListLabel() -> Job {0}", jobHandle);

      _logger.Info(LogCategory.Net, "Assembly Version: {0}", GetType().Assembly.GetName().Version);
    }


    #endregion
  }
}
