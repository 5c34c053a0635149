namespace evrilix.ListLabel23
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.IO;
	using System.Resources;
	using System.Threading;
	using System.Drawing.Printing;
	using System.Windows.Forms;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// The main component used for printing, designing and exporting.
	/// </summary>
	public partial class ListLabel : System.ComponentModel.Component, DesignerExtensions.IDesignerFunctionEnumeration, DesignerExtensions.IDesignerObjectEnumeration
	{
		#region Constants
		/// <summary>
		/// Only the low four bits of a project type name the base kind (list, label, card); higher
		/// bits are flags and are stripped before the type is compared.
		/// </summary>
		private const int DialogDestinationPreview = 2;
		private const int AllCallbacksMask = 0x7EFFFFFF;
		#endregion Constants

		#region Other public Functions
		/// <summary>
		/// Use this function to simply invoke the native print method to print one of the 3 project types. Optionally shows the file selection and option selection.
		/// </summary>
		/// <param name="userData">UserData object reference</param>
		/// <param name="projectType">Project type</param>
		/// <param name="projectFile">Path to a project file to open or to create</param>
		/// <param name="showFileSelect">Defines the behavior regarding the file selection dialog: not shown (false), shown if required in profi versions (true)</param>
		/// <param name="printMode">Defines the desired printing mode</param>
		/// <param name="boxType">List options in progress dialog</param>
		/// <param name="windowHandle">Parent window</param>
		/// <param name="dialogTitle">Title of the printing dialog</param>
		/// <param name="showPrintOptions">Optionally shows the print options</param>
		/// <param name="tempPath">Use this argument to change the location of temporary preview files</param>
		protected virtual void SimplePrint(object userData, LlProject projectType, string projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IntPtr windowHandle, string dialogTitle, bool showPrintOptions, string tempPath)
		{
			bool pageFull = false;
			bool oldIncPrev = IncrementalPreview;
			bool resetProjectState = false;
			int progress = 0;
			bool lastRecord = false;
			bool preview = (printMode == LlPrintMode.Preview);

			// Reset the preview control before printing into it
			if (printMode == LlPrintMode.PreviewControl)
			{
				// With no preview control set, incremental preview is switched off for this run
				// and restored after printing.
				if (PreviewControl == null)
					IncrementalPreview = false;

				var printPreviewControl = PreviewControl as System.Windows.Forms.PrintPreviewControl;
				if (printPreviewControl != null)
				{
					// Any earlier document is disposed before it is replaced once printing has
					// finished.
					if (printPreviewControl.Document != null)
						printPreviewControl.Document.Dispose();
				}
				else
				{
					var listLabelPreviewControl = PreviewControl as ListLabelPreviewControl;
					if (listLabelPreviewControl != null)
						listLabelPreviewControl.FileName = string.Empty;
				}
			}

			// The flag bits are dropped here so the extension switch below and the later
			// label/card checks compare plain values. For example, List with a high flag set maps
			// back to List. A type whose low bits match none of the three keeps its flags and
			// fails the switch below if no extension is given.
			if (((int)projectType & (int)ProjectTypeMask) == (int)LlProject.Label)
				projectType = LlProject.Label;
			else if (((int)projectType & (int)ProjectTypeMask) == (int)LlProject.Card)
				projectType = LlProject.Card;
			else if (((int)projectType & (int)ProjectTypeMask) == (int)LlProject.List)
				projectType = LlProject.List;
            
			// A project name with no extension gets the default project extension for its type; an
			// unknown type throws.
			if (string.IsNullOrEmpty(Path.GetExtension(projectFile)))
			{
                
				switch (projectType)
				{
					case LlProject.List:
						projectFile = projectFile +"." + FileExtensions.GetFileExtension(LlProject.List, LlFileType.Project);
						break;
					case LlProject.Label:
						projectFile = projectFile + "." + FileExtensions.GetFileExtension(LlProject.Label, LlFileType.Project);
						break;
					case LlProject.Card:
						projectFile = projectFile + "." + FileExtensions.GetFileExtension(LlProject.Card, LlFileType.Project);
						break;
					default:
						throw new LL_No_Project_Exception(string.Format("Unknown project type to get extension ({0})!", projectType.ToString()));
				}
			}

			// Define the custom print file dialog for Window Applications, always take the file argument in server applications / auto choice scenarios
			if (showFileSelect && !IsRunningInWebApp())
			{
				Core.LlSelectFileDlgTitleEx(windowHandle, dialogTitle, projectType, ref projectFile);
			}

			// Invoke the SaveFilename event handling function, in which you MIGHT decide what to do to when & where storing the project
			if (SaveFilename != null)
				OnSaveFilename(new SaveFilenameEventArgs(projectFile, false));

			Core.FileNamePendingPrint = projectFile;

			// Labels and cards get their data per record through DefineVariables, while lists
			// declare fields once and then fetch rows through DefineFields.
			bool hasRecords = (projectType == LlProject.Label || projectType == LlProject.Card);

            ChartFields.Clear();
			Variables.Clear();
			DefineElementsEventArgs defineArgs = new DefineElementsEventArgs(userData, true, progress, lastRecord, false);
			OnDefineVariables(defineArgs);
			progress = defineArgs.ProgressPercent; // fetch progress value from event

			if (!hasRecords)
			{
				// Lists declare their fields once in the beginning, labels and cards define their data per record, see below
				Fields.Clear();

				defineArgs = new DefineElementsEventArgs(userData, true, progress, lastRecord, false);
				OnDefineFields(defineArgs);
				progress = defineArgs.ProgressPercent; // fetch progress value from event
			}

            // In a web app no file dialog can supply a name, so an empty project file is an error.
            if (IsRunningInWebApp() && string.IsNullOrEmpty(projectFile))
                throw new LL_CfgNotFound_Exception("Make sure to set the AutoProjectFile property to the project of your choice!");

			LlBoxType boxTypeLocal = boxType;

            // Don't use the progress box for web applications
            if (IsRunningInWebApp())
			{
				boxTypeLocal = LlBoxType.None;
			}

			// Print the records
			Core.LlPrintWithBoxStart(projectType, projectFile, printMode, boxTypeLocal, windowHandle, dialogTitle);

			int copies = 1;

			// Throw an exception when trying to export in a serving environment without having added export options
			if (!(Core.Options is ExportPrintJobOptions) && IsRunningInWebApp() && printMode == LlPrintMode.Export && ExportOptions.Count == 0 && DefinePrintOptions == null)
					throw new LL_NoDestination_Exception("No destination error - make sure to add \"Export.File\", \"Export.Target\" and \"Export.Path\" to the ExportOptions enumeration!");

			OnDefinePrintOptions(System.EventArgs.Empty);

			// Set options relevant for the export, when the user has not done this before
			if ((printMode == LlPrintMode.Export || printMode == LlPrintMode.Preview || printMode == LlPrintMode.PreviewControl))
				SetExportOptions(printMode);

			// Preview filename is needed below
			string llFilename = Core.LlGetOptionString(LlOptionString.PreviewFileName);

			if (hasRecords)
			{
				// The copies the user asked for are read before the native option is forced to 1,
				// so the loop can print software copies without the printer multiplying them
				// again.
				copies = Core.LlPrintGetOption(LlPrintOption.Copies);
				if (!showPrintOptions)
					Core.LlPrintSetOption(LlPrintOption.Copies, 1);
			}

			// Define the custom print option dialog - suppressed on Web environments to prevent hanging
			if (showPrintOptions && !IsRunningInWebApp())
			{
				if (hasRecords)
				{
					Core.LlPrintSetOption(LlPrintOption.Copies, copies);
				}
				else
				{
					// List projects only offer printer copies in the dialog; labels and cards may
					// repeat records in software.
					Core.LlPrintSetOption(LlPrintOption.Dialog_OnlyPrinterCopies, 1);
				}

				Core.LlPrintOptionsDialog(windowHandle, dialogTitle);

				// In preview-control mode the destination stays fixed. Otherwise the dialog choice
				// decides whether a preview window is shown afterwards.
				if (printMode != LlPrintMode.PreviewControl)
					preview = (Core.LlPrintGetOption(LlPrintOption.Dialog_Destination) == DialogDestinationPreview);

				if (hasRecords)
				{
					// Without hardware copies the chosen count moves into the print loop and the
					// printer is told to print one copy. With hardware copies the printer keeps
					// the count and the loop prints once.
					if (!UseHardwareCopiesForLabels)
					{
						copies = Core.LlPrintGetOption(LlPrintOption.Copies);
						Core.LlPrintSetOption(LlPrintOption.Copies, 1);
					}
					else
					{
						copies = 1;
					}
				}
				else
				{
					// Reset copies to 1 for list projects when the printer doesn't support copies
					if (Core.LlPrintGetOption(LlPrintOption.Copies_Supported) == 0)
						Core.LlPrintSetOption(LlPrintOption.Copies, 1);
				}
			}

			string printerName = string.Empty;
			string cookie = string.Empty;
			Core.LlPrintGetPrinterInfo(ref printerName, ref cookie);
			string boxTextPattern = printerName;

			// Only overwrite the path when using preview printing to allow reading back the temporary files
			if (preview || printMode == LlPrintMode.PreviewControl)
				Core.LlPreviewSetTempPath(tempPath);

			if (hasRecords)
			{
                while (!lastRecord)
                {
					defineArgs = new DefineElementsEventArgs(userData, false, progress, lastRecord, false);
					OnDefineVariables(defineArgs);
					progress = defineArgs.ProgressPercent; // fetch progress value from event
					lastRecord = defineArgs.IsLastRecord; // fetch "LastRecord" value from event

					// The progress value comes from user event code and is clamped to 0..100
					// before it reaches the progress box. For example, 130 becomes 100 and -5
					// becomes 0.
					if (progress < 0)
						progress = 0;

					if (progress > 100)
						progress = 100;

					// Event reporting
					if (NotifyProgress != null)
					{
						var notifyProgressEventArgs = new NotifyProgressEventArgs(ref boxTextPattern, progress, NotifyProgressEventType.PrintProgress);
						OnNotifyProgress(notifyProgressEventArgs);
					}

					Core.LlPrintSetBoxText(boxTextPattern, progress);
					// Labels and cards print each record once per copy. When the hardware handles
					// copies, copies was set to 1 and each record prints once.
					for (int ic = copies; ic > 0; ic--)
					{
						while (!Core.LlPrint()) ;
					}
				}
			}
			else
			{
				bool access = false;

				// For lists the loop continues while records remain, or once more after the last
				// record when access is set because the page filled and the pending record still
				// has to be printed on the new page.
				while ((access && lastRecord && !pageFull) || (!lastRecord && !pageFull))
				{
					defineArgs = new DefineElementsEventArgs(userData, false, progress, lastRecord, false);
					OnDefineVariables(defineArgs);
					progress = defineArgs.ProgressPercent; // fetch progress value from event
					lastRecord = defineArgs.IsLastRecord; // fetch "LastRecord" value from event

					pageFull = false;

					try
					{
						// LlPrint is repeated until it returns true, which lets the page setup for
						// the current record finish before fields are printed.
						do
						{
						} while (!Core.LlPrint());
					}
					catch (LL_CannotCreateTempFile_Exception)
					{
						throw new LL_CannotCreateTempFile_Exception("No sufficient rights to create a file. When printing to export, make sure you have assigned sufficient rights to Export.Path and Export.File");
					}
					// When the current page index is beyond the last page in the requested range,
					// nothing more can be printed. The loop ends, and in preview-control mode the
					// job is also aborted.
					if (Core.LlPrintGetOption(LlPrintOption.PageIndex) > Core.LlPrintGetOption(LlPrintOption.LastPage))
					{
						// Detected a page range being empty (e. g. starting at page offset 20 for multi-page reports in preview control mode), hence we exit
						if (Core != null && AutoDestination == LlPrintMode.PreviewControl)
							Core.LlPrintAbort();
						break;
					}

					do
					{
						if (!access)
						{
							defineArgs = new DefineElementsEventArgs(userData, false, progress, lastRecord, resetProjectState);
							OnDefineFields(defineArgs);
							progress = defineArgs.ProgressPercent;
							lastRecord = defineArgs.IsLastRecord;
							resetProjectState = defineArgs.ResetProjectState;
						}

						if (progress < 0)
							progress = 0;

						if (progress > 100)
							progress = 100;

						if (NotifyProgress != null)
						{
							var notifyProgressEventArgs = new NotifyProgressEventArgs(ref boxTextPattern, progress, NotifyProgressEventType.PrintProgress);
							OnNotifyProgress(notifyProgressEventArgs);
						}

						Core.LlPrintSetBoxText(boxTextPattern, progress);

						pageFull = Core.LlPrintFields() == LlConst.LL_WRN_REPEAT_DATA;

						if (!access)
						{
							try
							{
								if (UseChartFields)
									Core.LlPrintDeclareChartRow(LlDeclareChartRow.ForObjects);
							}
							catch (ListLabelException) { }
						}

						// LlPrintFields returning -998 means the page overflowed. Setting access
						// makes the next pass skip asking for new field data, so the same record
						// is printed again after LlPrint starts a new page.
						if (pageFull)
						{
							// Page is full: start a new page and print the same record again
							access = true;
							pageFull = false;
							break;
						}
						access = false;

						// A reset splits the output. Pending field output is flushed first
						// (repeating while the page still overflows), then the project state is
						// reset, the variables are defined again and a fresh LlPrint starts the
						// next section.
						if (resetProjectState && !lastRecord)
						{
							while (Core.LlPrintFieldsEnd() == LlConst.LL_WRN_REPEAT_DATA) ;

							Core.LlPrintResetProjectState();

							defineArgs = new DefineElementsEventArgs(userData, false, progress, lastRecord, false);
							OnDefineVariables(defineArgs);

							do
							{
							} while (!Core.LlPrint());
							resetProjectState = false;
						}
					}
					while ((access && lastRecord && !pageFull) || (!lastRecord && !pageFull));
				}


				while (Core.LlPrintFieldsEnd() == LlConst.LL_WRN_REPEAT_DATA) ;
			}


			Core.LlPrintEnd();

			// Get the file name for the temporary preview file to display
			if (String.IsNullOrEmpty(llFilename))
				llFilename = Path.ChangeExtension(projectFile, ".ll");

			// The file name is kept and its folder is replaced by tempPath so it matches where
			// LlPreviewSetTempPath sent the file.
			if (!string.IsNullOrEmpty(tempPath))
			{
				string fileName = Path.GetFileName(llFilename);
				llFilename = Path.Combine(tempPath,fileName);
			}


			if (preview)
			{
				Core.LlPreviewDisplay(llFilename, String.Empty, windowHandle);
				// The preview window is modal here, so the temporary files can be deleted once it
				// closes.
				Core.LlPreviewDeleteFiles(llFilename, String.Empty);
			}
			if (printMode == LlPrintMode.PreviewControl)
			{
				if (PreviewControl == null)
					IncrementalPreview = oldIncPrev;

				if (PreviewControl != null)
				{
					var control = PreviewControl as System.Windows.Forms.PrintPreviewControl;

					if (control != null)
						control.Document = new ListLabelDocument(new PreviewFile(llFilename, true));

					var pc = PreviewControl as System.Windows.Forms.PrintPreviewDialog;

					if (pc != null)
						pc.Document = new ListLabelDocument(new PreviewFile(llFilename, true));


					var document = PreviewControl as ListLabelDocument;
					if (document != null)
						document.PreviewFile = new PreviewFile(llFilename, true);

					var previewControl = PreviewControl as ListLabelPreviewControl;
					if (previewControl != null)
						previewControl.FileName = llFilename;
				}
			}
		}
		#endregion Other public Functions

		#region General Methods

		/// <summary>
		/// Use this function to evaluate any expression
		/// </summary>
		/// <param name="expression">Expression to evaluate</param>
		/// <param name="includeFields">Includes the fields into the evaluation, which results in slower performance.</param>
		/// <returns>Expression output</returns>
		public object EvaluateExpression(string expression, bool includeFields)
		{
			// Extension objects are registered for the duration of the parse and are always
			// removed, even on failure.
			UpdateLLXBase(false);
			try
			{
                IntPtr expressionHandle = Core.LlExprParse(expression, includeFields);

                if (expressionHandle != IntPtr.Zero)
                {
                    object output = Core.LlExprEvaluateVar(expressionHandle);
                    // The handle is freed only on success; a zero handle has nothing to free.
                    Core.LlExprFree(expressionHandle);
                    return output;
                }
                else
                {
                    // Note: We don't get an exception code, hence we can only test for individual messages and should throw always a designer-related exception, because it's unknown what happened
                    throw new LL_Expression_Exception(Core.LlExprError());
                }
			}
			finally
			{
				RemoveLLXBase(false);
			}

		}
		#endregion

		#region Internal / Private Functions
		/// <summary>
		/// Unlike the public overload, this one leaves the parsed handle alive and hands it to the
		/// caller, who has to free it with LlExprFree.
		/// </summary>
		internal object EvaluateExpression(string expression, bool includeFields, out IntPtr expressionHandle)
		{
			UpdateLLXBase(false);
			try
			{
                expressionHandle = Core.LlExprParse(expression, includeFields);

                if (expressionHandle != IntPtr.Zero)
                {
                    return Core.LlExprEvaluateVar(expressionHandle);
                }
                else
                {
                    // Note: We don't get an exception code, hence we can only test for individual messages and should throw always a designer-related exception, because it's unknown what happened
                    throw new LL_Expression_Exception(string.Format("Expression invalid: \"{0}\"", Core.LlExprError()));
                }
			}
			finally
			{
				RemoveLLXBase(false);
			}
		}
		#endregion

		#region DesignerCollections
		/// <summary>
		/// Allows to add custom designer funtions.
		/// </summary>
		[Description("Allows to add custom designer funtions.")]
		[LlCategory("Designer")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public DesignerFunctionCollection DesignerFunctions
		{
			get { return _designerFunctions; }
		}

		/// <summary>
		/// Allows to add custom designer objects.
		/// </summary>
		[Description("Allows to add custom designer objects.")]
		[LlCategory("Designer")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public DesignerObjectCollection DesignerObjects
		{
			get { return _designerObjects; }
		}

		/// <summary>
		/// Allows to add custom designer actions.
		/// </summary>
		[Description("Allows to add custom designer actions.")]
		[LlCategory("Designer")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public DesignerActionCollection DesignerActions
		{
			get { return _designerActions; }
		}
		#endregion

		/// <summary>
		/// Gets or sets the ListLabelPreviewControl.
		/// </summary>
		[Description("Gets or sets the ListLabelPreviewControl.")]
		[LlCategory("Print")]
		public object PreviewControl
		{
			get { return _previewControl; }
			set
			{
				if (value == null)
				{
					if (_previewControl != null)
					{
						if (_previewControl is ListLabelPreviewControl)
							(_previewControl as ListLabelPreviewControl).Detach();

						_previewControl = null;
					}
				}
				else
				{
					// Only an attached ListLabelPreviewControl is detached when it is replaced;
					// other preview types are not tracked.
					if (_previewControl != null && IncrementalPreview && _previewControl is ListLabelPreviewControl)
						(_previewControl as ListLabelPreviewControl).Detach();

					_previewControl = value;
					if (IncrementalPreview && value is ListLabelPreviewControl)
						(value as ListLabelPreviewControl).Attach(this, 0);
				}
			}
		}

		#region Core
		/// <summary>
		/// Access to the internal core methods.
		/// </summary>
		[Description("Access to the internal core methods.")]
		[Browsable(false)]
		public LlCore Core
		{
			get
			{
				// While a single-threaded designer print is running, the core of the job on top of
				// the stack is used whichever thread asks. Other threads than the creating one get
				// their own core.
				if (ForceSingleThread && RunningPrintJobsInSingleThreadedMode.Count != 0)
				{
					return GetCoreFromThreadId(RunningPrintJobsInSingleThreadedMode.Peek(), true);
				}
				if (GetCurrentThreadId() != _creatingThreadId)
				{
					return GetCoreFromThreadId(GetCurrentThreadId(), true);
				}
				return _core;
			}
		}

		internal static int GetCurrentThreadId()
		{

			return System.Threading.Thread.CurrentThread.ManagedThreadId;
		}

		internal LlCore InternalCore(bool threadSpecific)
		{
			if (threadSpecific)
				return GetCoreFromThreadId(GetCurrentThreadId(), true);

			return _core;
		}
		#endregion Core

		#region Licensing
		/// <summary>
		/// Sets your personal license information. Important: Has to be set before redistribution.
		/// </summary>
		[Browsable(true)]
		[Description("Sets your personal license information. Important: Has to be set before redistribution.")]
		[DefaultValue("")]
		[LlCategory("Configurations")]
		public string LicensingInfo
		{
			get { return _licensingInfo; }
			set
			{
				Core.LlSetOptionString(LlOptionString.LicensingInfo, value);
				_licensingInfo = value;
			}
		}
		#endregion

		#region Encryption
		/// <summary>
		/// Sets a password for encryption of the project files
		/// </summary>
		[Browsable(true)]
		[Description("Sets a password for encryption of the project files")]
		[DefaultValue("")]
		[LlCategory("Configurations")]
		public string ProjectPassword
		{
			get { return _projectPassword; }
			set
			{
				Core.LlSetOptionString(LlOptionString.ProjectPassword, value);
				_projectPassword = value;
			}
		}
		#endregion

		#region Fields, Variables and ChartFields
		/// <summary>
		/// Access and add fields
		/// </summary>
		[Description("Access and add fields")]
		[Browsable(false)]
		public FieldCollection Fields => Core.Fields;

		/// <summary>
		/// Access and add variables
		/// </summary>
		[Description("Access and add variables")]
		[Browsable(false)]
		public VariableCollection Variables => Core.Variables;

		/// <summary>
		/// Access and add chart fields
		/// </summary>
		[Description("Access and add chart fields")]
		[Browsable(false)]
		public ChartFieldCollection ChartFields => Core.ChartFields;

		#endregion

		#region Language
		/// <summary>
		/// Sets the language for the configuration dialogs.
		/// </summary>
		[Localizable(true)]
		[Description("Sets the language for the configuration dialogs.")]
		[DefaultValue(LlLanguage.Default)]
		[LlCategory("Designer")]
		public LlLanguage Language
		{
			get { return _language; }
			set
			{
				_language = value;

				// Record internal values to be restored
				bool init = Core.Handle != -1;
				// Reopening the job under a new language resets the engine options, so every
				// option is read here first and written back after LlJobOpen.
				LlUnits oldUnit = Unit;
				string liInfo = LicensingInfo;
				string pwd = ProjectPassword;
				bool oldHelpAvail = HelpAvailable;
				bool oldAutoMultipage = AutoMultipage;
				bool spaceOpt = SpaceOptimization;
				bool varsCaseSens = VarsCaseSensitive;
				bool xlatVarNames = XlatVarNames;
				bool bNoPrintJobSupervision = NoPrintJobSupervision;
				bool oldCreateInfo = CreateInfo;
				bool oldAddVarsToFields = AddVarsToFields;
				bool oldConvertCRLF = ConvertCRLF;
				bool delayTableHeader = DelayTableHeader;
				int emfResolution = EMFResolution;
				LlNewExpressions newExpressions = NewExpressions;
				bool noNoTableCheck = NoNoTableCheck;
				bool noParameterCheck = NoParameterCheck;
				bool sortVariables = SortVariables;
				LlStorageSystem storageSystem = StorageSystem;
				bool supportPageBreak = SupportPageBreak;
				LlTableColoring tableColoring = TableColoring;
				bool useBarcodeSizes = UseBarcodeSizes;
				bool useHostprinter = UseHostprinter;
				bool interCharSpacing = InterCharSpacing;
				bool includeFontDescent = IncludeFontDescent;
				bool useChartFields = UseChartFields;
				bool oldEnableCallbacks = EnableCallbacks;
				bool oldCheckUsedIdentifiers = CheckUsedIdentifiers;
				LlDialog3DText old3DText = Dialog3DText;
				bool oldCompressStorage = CompressStorage;
				int oldPreviewZoom = PreviewZoom;
				bool oldIncPrev = IncrementalPreview;
				LlTabStop oldTabStops = TabStops;
				LlDialogBitmapButton oldDialogBitmapButton = DialogButtons;
				LlDialogFrame oldDialogFrame = DialogFrame;
				LlDialogMode oldDialogMode = DialogMode;
				DataBindingMode oldDataBindingMode = DataBindingMode;

				if (init)
				{
					if (EnableCallbacks)
						Core.LlSetNotificationCallback(null);
					Core.LlJobClose();
				}
				// The RTF limit is set before the job is opened so the new job picks it up.
				Core.LlSetOption(LlOption.MaxRtfVersion, _maxRTFVersion);
				Core.LlJobOpen((Int32)Language);

                // The new job starts with empty data collections; callers have to define them
                // again.
                Variables.Clear();
                Fields.Clear();
		        ChartFields.Clear();

                // Restore options/states
                if (init)
		        {
		            LicensingInfo = liInfo;
		            ProjectPassword = pwd;
                    HelpAvailable = oldHelpAvail;
		            AutoMultipage = oldAutoMultipage;
		            SpaceOptimization = spaceOpt;
		            VarsCaseSensitive = varsCaseSens;
					XlatVarNames = xlatVarNames;
		            CreateInfo = oldCreateInfo;
		            AddVarsToFields = oldAddVarsToFields;
		            ConvertCRLF = oldConvertCRLF;
		            DelayTableHeader = delayTableHeader;
		            EMFResolution = emfResolution;
		            NewExpressions = newExpressions;
		            NoNoTableCheck = noNoTableCheck;
		            NoParameterCheck = noParameterCheck;
		            SortVariables = sortVariables;
		            StorageSystem = storageSystem;
		            SupportPageBreak = supportPageBreak;
		            TableColoring = tableColoring;
		            UseBarcodeSizes = useBarcodeSizes;
		            UseHostprinter = useHostprinter;
		            InterCharSpacing = interCharSpacing;
		            IncludeFontDescent = includeFontDescent;
		            UseChartFields = useChartFields;
		            EnableCallbacks = oldEnableCallbacks;
		            CheckUsedIdentifiers = oldCheckUsedIdentifiers;
		            Dialog3DText = old3DText;
		            CompressStorage = oldCompressStorage;
		            PreviewZoom = oldPreviewZoom;
		            TabStops = oldTabStops;
		            DialogButtons = oldDialogBitmapButton;
		            DialogFrame = oldDialogFrame;
		            DialogMode = oldDialogMode;
		            NoPrintJobSupervision = bNoPrintJobSupervision;
		            IncrementalPreview = oldIncPrev;
		            Unit = oldUnit;
                    DataBindingMode = oldDataBindingMode;
		        }
		        UpdateDlgboxMode();
		        if (EnableCallbacks)
		        {
		            if (_callbackHandler == null)
		                _callbackHandler = new LlCallbackHandler(GeneralLlCallback);

		            Core.LlSetNotificationCallback(_callbackHandler);
		            // With callbacks enabled, every notification is requested again on the new
		            // job. AllCallbacksMask enables all mask bits except those it leaves clear.
		            Core.LlSetOption(LlOption.CallbackMask, AllCallbacksMask);
		        }
			}
		}

		/// <summary>
		/// Allows to disable the callbacks/ events for performance purposes.
		/// </summary>
		[Description("Allows to disable the callbacks/ events for performance purposes.")]
		[DefaultValue(true)]
		[LlCategory("Configurations")]
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool EnableCallbacks { get; set; }

		/// <summary>
		/// Allows to disable the UsedIdentifiers check.
		/// </summary>
		[Description("Allows to disable the UsedIdentifiers check.")]
		[DefaultValue(true)]
		[LlCategory("Configurations")]
		[Browsable(false)]
		public bool CheckUsedIdentifiers { get; set; }

		/// <summary>
		/// Sets the debug mode. You may link multiple options like "LlDebug.Enabled | LlDebug.LogToFile".
		/// </summary>
		[Description("Sets the debug mode. You may link multiple options like \"LlDebug.Enabled | LlDebug.LogToFile\".")]
		[DefaultValue(LlDebug.Disabled)]
		[LlCategory("Configurations")]
		public LlDebug Debug
		{
			get { return _debug; }
			set
			{
				// Printer info and file logging need debug output, so either flag also turns on
				// Enabled.
				if ((value & LlDebug.PrinterInfo) == LlDebug.PrinterInfo || (value & LlDebug.LogToFile) == LlDebug.LogToFile)
				{
					_debug = value | LlDebug.Enabled;
				}
				else
				{
					_debug = value;
				}
				LlCore.LlSetDebug(_debug);
			}
		}

		internal ILlLogger Logger
		{
			get { return _logger ?? LoggingHelper.DummyLogger; }
		}

		internal bool HasExplicitLogger()
		{
			// The adapter only forwards core debug output and does not count as a logger set by
			// the user.
			return _logger != null && !(_logger is LoggingHelper.LlCoreDebugSink2LoggerAdapter);
		}

		/// <summary>
		/// Sets the log file's path if log to file is enabled (Debug = LlDebug.Enabled | LlDebug.LogToFile.
		/// </summary>
		[Description("Sets the log file's path if log to file is enabled (Debug = LlDebug.Enabled | LlDebug.LogToFile.")]
		[LlCategory("Configurations")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public string DebugLogFilePath
		{
			get
			{
				try
				{
					return Core.LlGetOptionString(LlOptionString.LogFilePath);
				}
				catch (ListLabelException)
				{
					return null;
				}
			}
			set
			{
				// Null is passed on as an empty path.
				string validFilePath = (value != null) ? value : string.Empty;
				Core.LlSetOptionString(LlOptionString.LogFilePath, validFilePath);
			}
		}

		/// <summary>
		/// Determines whether button texts are displayed in 3D-style or not.
		/// </summary>
		[Description("Determines whether button texts are displayed in 3D-style or not.")]
		[DefaultValue(LlDialog3DText.Texts_2D)]
		[LlCategory("Designer")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public LlDialog3DText Dialog3DText
		{
			get { return _dialog3DText; }
			set
			{
				_dialog3DText = value;
				UpdateDlgboxMode();
			}
		}

		/// <summary>
		/// Determines whether button are displayed with bitmaps or not.
		/// </summary>
		[Description("Determines whether button are displayed with bitmaps or not.")]
		[DefaultValue(LlDialogBitmapButton.Without_Bitmaps)]
		[LlCategory("Designer")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public LlDialogBitmapButton DialogButtons
		{
			get
			{
				return _dialogButtons;
			}
			set
			{
				_dialogButtons = value;
				UpdateDlgboxMode();
			}
		}

		/// <summary>
		/// Sets different frame styles for dialogs.
		/// </summary>
		[DefaultValue(LlDialogFrame.Standard)]
		[Description("Sets different frame styles for dialogs.")]
		[LlCategory("Designer")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public LlDialogFrame DialogFrame
		{
			get { return _dialogFrame; }
			set
			{
				_dialogFrame = value;
				UpdateDlgboxMode();
			}
		}

		/// <summary>
		///  Sets the dialog box style.
		/// </summary>
		[DefaultValue(LlDialogMode.Office2003)]
		[Description(" Sets the dialog box style.")]
		[LlCategory("Designer")]
		public LlDialogMode DialogMode
		{
			get
			{
				return _dialogMode;
			}
			set
			{
				_dialogMode = value;
				UpdateDlgboxMode();
			}
		}

		/// <summary>
		/// If true, variables are also displayed in field select dialogs.
		/// </summary>
		[Description("If true, variables are also displayed in field select dialogs.")]
		[DefaultValue(false)]
		[LlCategory("Designer")]
		public bool AddVarsToFields
		{
			get { return Core.LlGetOption(LlOption.AddVarsToFields) == 1; }
			set { Core.LlSetOption(LlOption.AddVarsToFields, Convert.ToInt32(value)); }
		}

		/// <summary>
		/// Page breaks are handled automatically. The user is still informed about page breaks.
		/// </summary>
		[Description("Page breaks are handled automatically. The user is still informed about page breaks.")]
		[DefaultValue(true)]
		[LlCategory("Print")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public bool AutoMultipage
		{
			get { return Core.LlGetOption(LlOption.AutoMultiPage) == 1; }
			set { Core.LlSetOption(LlOption.AutoMultiPage, Convert.ToInt32(value)); }
		}

		/// <summary>
		/// The preview files are stored in a compressed format.
		/// </summary>
		[Description("The preview files are stored in a compressed format.")]
		[DefaultValue(false)]
		[LlCategory("Preview")]
		public bool CompressStorage
		{
			// Only the low byte counts as the on/off state; true is written as -1 (all bits set).
			get { return (Core.LlGetOption(LlOption.CompressStorage) & 0xFF) != 0; }
			set { Core.LlSetOption(LlOption.CompressStorage, value ? -1 : 0); }
		}

		/// <summary>
		/// CR-LF combinations in field and variable contents are changed to LF. This setting prevents doubled line feeds.
		/// </summary>
		[Description("CR-LF combinations in field and variable contents are changed to LF. This setting prevents doubled line feeds.")]
		[DefaultValue(true)]
		[LlCategory("Print")]
		public bool ConvertCRLF
		{
			get { return Core.LlGetOption(LlOption.ConvertCRLF) == 1; }
			set { Core.LlSetOption(LlOption.ConvertCRLF, Convert.ToInt32(value)); }
		}

		/// <summary>
		/// If this property is set to TRUE, informations about the creation are being added to the project file. This information contains e.g. the date and main DLL version info.
		/// </summary>
		[Description("If this property is set to TRUE, informations about the creation are being added to the project file. This information contains e.g. the date and main DLL version info.")]
		[DefaultValue(true)]
		[LlCategory("Designer")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public bool CreateInfo
		{
			get { return Core.LlGetOption(LlOption.SetCreationInfo) == 1; }
			set { Core.LlSetOption(LlOption.SetCreationInfo, Convert.ToInt32(value)); }

		}

		/// <summary>
		/// If this property is set to TRUE, a Designer preview is available in databound mode.
		/// </summary>
		[Description("If this property is set to TRUE, a Designer preview is available in databound mode.")]
		[DefaultValue(true)]
		[LlCategory("Designer")]
		public bool AutoDesignerPreview
		{
			get
			{
				return autoDesignerPreview;
			}
			set
			{
				autoDesignerPreview = value;
			}
		}

		/// <summary>
		/// If this property is set to TRUE, the Designer preview will be executed in the main UI thread.
		/// </summary>
		[Description("If this property is set to TRUE, the Designer preview will be executed in the main UI thread.")]
		[DefaultValue(false)]
		[LlCategory("Designer")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public bool ForceSingleThread
		{
			get { return _forceSingleThread; }
			set
			{
				// Setting false only clears the field; the native options set by an earlier true
				// stay as they are.
				if (value)
				{
					Core.LlSetOption(LlOption.DesignerPrintSingleThreaded, 1);
					Core.LlSetOption(LlOption.DataproviderThreadedness, 0);

				}
				_forceSingleThread = value;
			}
		}

		/// <summary>
		/// If this property is set to TRUE the header of a table will only be printed if data for the table is supplied.
		/// </summary>
		[Description("If this property is set to TRUE the header of a table will only be printed if data for the table is supplied.")]
		[DefaultValue(true)]
		[LlCategory("Designer")]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool DelayTableHeader
		{
			get { return Core.LlGetOption(LlOption.DelayTableHeader) == 1; }
			set { Core.LlSetOption(LlOption.DelayTableHeader, Convert.ToInt32(value)); }
		}

		/// <summary>
		/// Sets the resolution for the temporary metafile, which is created during print to preview, printer or file, to 1/n mm.
		/// </summary>
		[Description("Sets the resolution for the temporary metafile, which is created during print to preview, printer or file, to 1/n mm.")]
		[DefaultValue(0)]
		[LlCategory("Print")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public int EMFResolution
		{
			get { return Core.LlGetOption(LlOption.EmfResolution); }
			set { Core.LlSetOption(LlOption.EmfResolution, value); }
		}

		/// <summary>
		/// Sets the code of the character that is used to divide an expression in multiple lines in the expression wizard. This value might have to be set when using foreign languages or character sets.
		/// </summary>
		[Description("Sets the code of the character that is used to divide an expression in multiple lines in the expression wizard. This value might have to be set when using foreign languages or character sets.")]
		[DefaultValue(164)]
		[LlCategory("Representation Codes")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public int ExpressionSeparator
		{
			get { return Core.LlGetOption(LlOption.ExpressionSeparatorRepresentationCode); }
			set { Core.LlSetOption(LlOption.ExpressionSeparatorRepresentationCode, value); }
		}

		/// <summary>
		/// Determines whether to show help buttons or not.
		/// </summary>
		[Description("Determines whether to show help buttons or not.")]
		[DefaultValue(true)]
		[LlCategory("Designer")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public bool HelpAvailable
		{
			get { return Core.LlGetOption(LlOption.HelpAvailable) == 1; }
			set { Core.LlSetOption(LlOption.HelpAvailable, Convert.ToInt32(value)); }
		}

		/// <summary>
		/// When using fonts with extreme descent the descent is added to the line height.
		/// </summary>
		[Description("When using fonts with extreme descent the descent is added to the line height.")]
		[DefaultValue(true)]
		[LlCategory("Print")]
		public bool IncludeFontDescent
		{
			get { return Core.LlGetOption(LlOption.IncludeFontDescent) == 1; }
			set { Core.LlSetOption(LlOption.IncludeFontDescent, Convert.ToInt32(value)); }
		}

		#endregion
	}
}
