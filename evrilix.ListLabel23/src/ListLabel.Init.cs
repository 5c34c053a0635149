/*
 * Sets up and tears down a ListLabel print job. Init attaches logging, creates the worker, export
 * options and core, and reads app settings for the log path, debug mode and language. It then
 * opens the job by culture or language, registers the notification callback when asked and assigns
 * default option values. Dispose undoes this in order: it waits for printing to finish before
 * disposing the core, then deletes temporary files and frees native memory. UpdateLLXBase and
 * RemoveLLXBase form a reference-counted pair that must be called in balance. Smaller helpers
 * convert dates, build dialog mode flags and split words.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Drawing.Design;
using System.Runtime.InteropServices;
using System.Threading;
using System.IO;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Globalization;
using System.ComponentModel.Design.Serialization;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Reflection;
using evrilix.ListLabel23;
using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.DesignerExtensions;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// Provides everything concerning preview, printing and designing
    /// </summary>
    /// <remarks>This control implements everthing you need for printing and designing label and report projects</remarks>
    /// <example>The following example prints the file called "<b>test.lst</b>" which is located in the current directory. The
    /// printer dialog box is suppressed.
    /// <code language="cs">
    /// // Prints the file test.lst in directory bin\debug (or bin\release)
    /// listLabel1.ProjectFile = "test"; // filename extension not necessary
    /// listLabel1.ShowPrinterDialog = false;
    /// listLabel1.Print();
    /// </code>
    /// </example> 
    public partial class ListLabel : Component, IDesignerObjectEnumeration, IDesignerFunctionEnumeration
    {
        /// <summary>
        /// Initializes the component and opens the print job
        /// </summary>
        protected void Init(LlLanguage language, CultureInfo culture, bool enableCallbacks, String debugLogFilePath, ILlLogger logger)
        {
            if (logger != null)
            {
                // The returned handle is kept so Dispose can remove this thread's debug sink
                // later.
                _registeredDebugSinkHandle = LlCore.SetDebugSinkForCurrentThreadFromLogger(logger);
                _logger = logger;
            }
            _creatingThreadId = GetCurrentThreadId();

            _worker = new ListLabelPrintWorker(this);
            _exportOptions = new ListLabelExportOptions(this);

            // A core that already exists is kept; a new one is created only when none is present.
            if (Core == null)
                _core = new LlCore(this);

            // Without a caller-supplied logger, the adapter is used as a fallback; Dispose clears
            // _logger only when it holds this adapter type.
            if (_logger == null)
                _logger = new LoggingHelper.LlCoreDebugSink2LoggerAdapter(this);

            Logger.Info(LogCategory.Net, "> ListLabel()");

            Dictionary = new ListLabelDictionary(this);

            _projectParameters = new ProjectParameters(Core);
            _fileExtensions = new FileExtensions(Core);

            
            // Debugging starts off, and only the config values or the debugLogFilePath argument
            // below switch it on.
            _debug = LlDebug.Disabled;

            // Needs the core created above, because the configured path is written straight into
            // the core's options.
            String debugLogFilePathInConfig = ConfigurationManager.AppSettings["ListLabel DebugLogFilePath"];
            if (debugLogFilePathInConfig != null)
                Core.LlSetOptionString(LlOptionString.LogFilePath, debugLogFilePathInConfig);

            // Only the exact string "1" enables debugging; file logging is added only when the
            // config also gave a path, so EnableDebug=1 with no path yields Enabled alone.
            String enableDebugInConfig = ConfigurationManager.AppSettings["ListLabel EnableDebug"];
            if (enableDebugInConfig != null &&
                enableDebugInConfig == "1")
            {
                if (debugLogFilePathInConfig != null)
                    Debug = LlDebug.Enabled | LlDebug.LogToFile;
                else
                    Debug = LlDebug.Enabled;
            }

            // The config language is consulted only when the caller passed Default; the name is
            // matched ignoring case, and an unknown name throws ArgumentException, which falls
            // back to Default.
            if (language == LlLanguage.Default)
            {   
                String languageAsString = ConfigurationManager.AppSettings["ListLabel Language"];
                if (languageAsString != null)
                {
                    try
                    {
                        language = (LlLanguage)Enum.Parse(typeof(LlLanguage), languageAsString, true);
                    }
                    catch (ArgumentException)
                    {
                        language = LlLanguage.Default;
                    }
                }
            }
            // An explicit path argument overrides the config path and turns on file logging
            // whatever the EnableDebug setting says.
            if (debugLogFilePath != null)
            {
                Core.LlSetOptionString(LlOptionString.LogFilePath, debugLogFilePath);
                Debug = LlDebug.Enabled | LlDebug.LogToFile;
            }
            // A culture takes precedence over the language argument; in that branch _language is
            // not read back from the core.
            if (culture != null)
            {
                Core.LlJobOpenLCID(culture.LCID);
                Core.LlSetOption(LlOption.LCID, culture.LCID);
            }
            else
            {
                // After opening, the core's resolved language is read back, so a Default request
                // is stored as whatever language the core settled on.
                Core.LlJobOpen((int)language);
                _language = (LlLanguage)Core.Language;
            }
              

            // UpdateLLXBase attaches a data provider only when the mode is at least Eager, so this
            // starting mode keeps it from doing so.
            this.DataBindingMode = DataBindingMode.DelayLoad;
            // Must follow the job open, because it sets UIStyle on the core using the cached
            // dialog fields.
            UpdateDlgboxMode();

            this.EnableCallbacks = enableCallbacks;

            if (this.EnableCallbacks)
            {
                // The delegate is held in a field so it stays reachable for as long as native code
                // may call it.
                _callbackHandler = new LlCallbackHandler(GeneralLlCallback);
                Core.LlSetNotificationCallback(_callbackHandler);
                Core.LlSetOption(LlOption.CallbackMask, AllCallbacksMask);
            }

            // These start empty, and UpdateLLXBase registers the LLX interface only when one of
            // them is non-empty.
            _designerFunctions = new DesignerFunctionCollection();
            _designerObjects = new DesignerObjectCollection();
            _designerActions = new DesignerActionCollection();

            this.ProjectPassword = String.Empty;

            // Set the ListLabel default values
            this.HelpAvailable = true;
            this.AutoMultipage = true;
            this.SpaceOptimization = true;
            this.VarsCaseSensitive = false;
            this.XlatVarNames = true;
            this.CreateInfo = true;
            this.AddVarsToFields = false;
            this.ConvertCRLF = true;
            this.DelayTableHeader = true;
            this.EMFResolution = 0;
            this.NewExpressions = LlNewExpressions.Formula;
            this.NoNoTableCheck = true;
            this.NoParameterCheck = false;
            this.SortVariables = true;
            this.StorageSystem = LlStorageSystem.SingleFile;
            this.SupportPageBreak = true;
            this.TableColoring = LlTableColoring.ListLabel;
            this.UseBarcodeSizes = false;
            this.UseHostprinter = false;
            this.InterCharSpacing = false;
            this.IncludeFontDescent = true;
            this.UseChartFields = false;
            this.EnableCallbacks = true;
            this.CheckUsedIdentifiers = true;
            this.Dialog3DText = LlDialog3DText.Texts_2D;
            this.CompressStorage = false;
            this.PreviewZoom = 100;
            this.TabStops = LlTabStop.Delete;
            this.DialogButtons = LlDialogBitmapButton.Without_Bitmaps;
            this.DialogFrame = LlDialogFrame.Standard;
            this.DialogMode = LlDialogMode.Office2003;
            this.NoPrintJobSupervision = false;
            this.IncrementalPreview = true;
            _maxRTFVersion = MaxRTFVersion;
            UseHardwareCopiesForLabels = false;
            InplaceDesignerHandle = IntPtr.Zero;
            this.MaximumDataDefinitionRecursionDepth = 2;
            DrilldownAvailable = true;

            WebDesignerMode = false;

            // Logged last, after the job is open, so the handle shown is the real job handle.
            Logger.Info(LogCategory.Net, "< ListLabel() -> Job {0}", Core.Handle);
            Logger.Info(LogCategory.Net, "Assembly Version: {0}", this.GetType().Assembly.GetName().Version);
        }

        /// <summary>
        /// This method sets a custom version of the localization dictionary that allows you to get labels of collections, object variables and filter variables.
        /// </summary>
        /// <param name="dictionary">An instance of a class implementing <see cref="IQueryableLocalizationDictionary"/>.</param>
        /// <remarks>This method is present in the .NET 4.0 compatible assemblies only.</remarks>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void SetCustomDictionary(IQueryableLocalizationDictionary dictionary)
        {
            // Replaces the dictionary that Init created.
            Dictionary = dictionary;
        }

        /// <summary>
        /// Dispose resources
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The flag makes the cleanup run once; base.Dispose is still called on every call.
            if (!_disposed)
            {
                // Managed cleanup runs only on an explicit Dispose; on the finalizer path only the
                // flag is set.
                if (disposing)
                {
                    Logger.Info(LogCategory.Net, "ListLabel.Dispose() Job {0}", Core.Handle);

                    // Dispose all managed resources.                
                    Logger.Debug(LogCategory.Net, "ListLabel.Dispose(): Disposing managed resources");
                    // Only a ListLabelPreviewControl is detached; other preview controls are left
                    // alone.
                    if (PreviewControl != null && PreviewControl is ListLabelPreviewControl)
                        (PreviewControl as ListLabelPreviewControl).Detach();

                    // Children registered through AddToChildList are disposed before the core and
                    // job go away.
                    foreach (IDisposable child in _childList)
                        child.Dispose();

                    Logger.Debug(LogCategory.Net, "ListLabel.Dispose(): Disposing core object and closing job");
                    // Waits for any running print before the core is disposed, so the job is not
                    // torn down mid-print.
                    if (_worker != null)
                        _worker.WaitForPrintFinished();
                    if (_core != null)
                    {
                        _core.Dispose();

                        // Only the fallback adapter is dropped; a logger supplied by the caller
                        // stays referenced.
                        if (_logger != null && (_logger as LoggingHelper.LlCoreDebugSink2LoggerAdapter) != null)
                            _logger = null;
                       
                    }

                    // An IOException on one file is swallowed so the remaining files are still
                    // tried; other exception types propagate.
                    foreach (String file in _filesToDelete)
                    {
                        try
                        {
                            File.Delete(file);
                        }
                        catch (IOException)
                        {
                        }
                    }

                    if (_worker != null)
                    {
                        _worker.WaitForPrintFinished();
                        _worker.Dispose();
                    }

                    // Frees the help text buffer allocated with the COM task allocator.
                    if (_varHelpText != IntPtr.Zero)
                        Marshal.FreeCoTaskMem(_varHelpText);


                    // Zeroed after removal so a second pass cannot remove the sink twice.
                    if (_registeredDebugSinkHandle != IntPtr.Zero)
                    {
                        LlCore.LlRemoveDebugSinkForCurrentThread(_registeredDebugSinkHandle);
                        _registeredDebugSinkHandle = IntPtr.Zero;
                    }

                    if (_tableCacheForTranslateFilterSyntax != null)
                    {
                        // Only cached tables that implement IDisposable are disposed; the rest are
                        // simply dropped with the cache.
                        foreach (var table in _tableCacheForTranslateFilterSyntax.Values)
                        {
                            var disposable = table as IDisposable;
                            if (disposable != null)
                                disposable.Dispose();
                        }
                    }
                    _tablesOfCurrentProvider = null;

                    // Each registered designer function is cast to DesignerFunction and given its
                    // CleanUp call.
                    if (_designerFunctions.Count > 0)
                    {
                        foreach (IDesignerFunction inst in _designerFunctions)
                        {
                            (inst as DesignerFunction).CleanUp();
                        }
                    }
                    Logger.Info(LogCategory.Net, "ListLabel.Dispose(): Done");

                }
                // Set even when disposing is false, so a later explicit Dispose does no managed
                // cleanup.
                _disposed = true;
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Updates connection to LLX parent dll (internal use only, keep it balanced)
        /// </summary>
        /// <param name="setDataProvider">Specifies if we should also attach the provider interface</param>
        protected internal void UpdateLLXBase(bool setDataProvider)
        {
            // Runs only when the core owns the job, and only when at least one designer function
            // or object exists.
            if (Core.OwnsJob)
            {
                if (_designerFunctions.Count > 0 || _designerObjects.Count > 0)
                {
                    // Only the first call hands the IUnknown to the core; later calls just raise
                    // the count. For example, two calls leave the count at 2, and the second
                    // RemoveLLXBase clears the option.
                    if (_refCountLLXBase == 0)
                    {
                        Interlocked.Increment(ref _refCountLLXBase);

                        IntPtr unknown = Marshal.GetIUnknownForObject(this);
                        Core.LlSetOption(LlOption.LLXInterface, unknown);
                        _currentInterface = unknown;
                        // Release drops the reference that GetIUnknownForObject added; the pointer
                        // kept in _currentInterface acts as a marker that registration happened.
                        Marshal.Release(unknown);                        
                    }
                    else
                    {
                        Interlocked.Increment(ref _refCountLLXBase);
                    }

                }
            }

            // if we have a DataProvider then set it!
            if (setDataProvider && (DataBindingMode >= DataBindingMode.Eager) && GetDataProvider() != null)
            {
                // The data provider is not reference-counted: a fresh proxy is set on every
                // qualifying call, and the local reference is released at once.
                IntPtr unknownDataProvider = Marshal.GetIUnknownForObject(new DataProviderInterfaceProxyRoot(this));
                Core.LlSetOption(LlOption.LLXDataProvider, unknownDataProvider);
                Marshal.Release(unknownDataProvider);
                
            }
        }
        /// <summary>
        /// Removes connection to LLX parent dll (internal use only, keep it balanced)
        /// </summary>
        /// <param name="removeDataProvider">Specified if we should perform cleanup of data interface also</param>
        protected internal void RemoveLLXBase(bool removeDataProvider)
        {
            if (Core.OwnsJob)
            {
                // Decrements only if an interface was registered, so an unmatched call does
                // nothing to the count.
                if (_currentInterface != IntPtr.Zero)
                {
                    if (Interlocked.Decrement(ref _refCountLLXBase) == 0)
                    {
                        Core.LlSetOption(LlOption.LLXInterface, 0);
                        _refCountLLXBase = 0;
                        // dereferencing is done by the std. deleter
                        _currentInterface = IntPtr.Zero;
                    }
                }

                if (removeDataProvider)
                {
                   
                    // The data provider option is left in place while the core is printing.
                    if (!Core.IsPrinting)
                    {
                        Core.LlSetOption(LlOption.LLXDataProvider, 0);
                    }
                }

            }
        }

        protected internal void CleanUpAfterPrint()
        {
            // Disposes the clones each designer object made for the calling thread only.
            foreach (DesignerObject currentOle in DesignerObjects)
            {
                currentOle.DisposeAllClonesForCurrentThread();
            }
        }

        /// <summary>
        /// Children added here are disposed in Dispose.
        /// </summary>
        internal void AddToChildList(IDisposable child)
        {
            _childList.Add(child);
        }

        /// <summary>
        /// Convert a .NET date to a Julian datetime value.
        /// </summary>
        /// <param name="myDate"><see cref="DateTime"/></param>
        /// <returns>Julian datetime</returns>
        protected static double DateToJulian(DateTime myDate)
        {
            // 1899-12-30 is the OLE Automation date epoch. For example, 1900-01-01 12:00 gives 2
            // whole days plus 43200/86400 = 0.5, which is 2.5.
            DateTime baseDate = new DateTime(1899, 12, 30, 0, 0, 0);
            DateTime dateOnly = new DateTime(myDate.Year, myDate.Month, myDate.Day, 0, 0, 0);
            TimeSpan wholeDays = dateOnly - baseDate;
            // The time of day is always added as a positive fraction, even for dates before the
            // epoch; DateTime.Kind is ignored.
            TimeSpan timeOfDay = myDate - dateOnly;
            return (wholeDays.TotalDays + timeOfDay.TotalSeconds / (24.0 * 60.0 * 60.0));
        }

        /// <summary>
        /// Convert a Julian date to .NET datetime.
        /// </summary>
        /// <param name="myDate">julian date</param>
        /// <returns><see cref="DateTime"/></returns>
        protected static DateTime JulianToDate(double myDate)
        {
            // Reads the value as an 8-digit day-month-year pattern rather than a day count like
            // DateToJulian returns: 25122023 becomes "25122023", which is year 2023, month 12, day
            // 25. Invalid parts make the DateTime constructor throw.
            String myDay = myDate.ToString("00000000");;
            return new DateTime(Int32.Parse(myDay.Substring(4, 4)), Int32.Parse(myDay.Substring(2, 2)), Int32.Parse(myDay.Substring(0, 2)));
        }
        /// <summary>
        /// Sets the dialog modes according to currently cached settings
        /// </summary>
        protected void UpdateDlgboxMode()
        {
            Int32 uiStyle;
            // The value 10 is used for both Native2003 and Office2007; any other mode passes its
            // own enum value through with uiStyle 0.
            Int32 dialogMode = 10; // default

            switch (_dialogMode)
            {
                case LlDialogMode.Native2003:
                    uiStyle = 1;
                    break;
                case LlDialogMode.Office2007:
                    uiStyle = 2;
                    break;
                default:
                    uiStyle = 0;
                    dialogMode = (int)_dialogMode;
                    break;
            }

            // The frame, 3D-text and button settings are ORed in as flags on top of the chosen
            // mode value.
            dialogMode = dialogMode | (int)_dialogFrame | (int)_dialog3DText | (int)_dialogButtons;

            // The dialog box mode is set through a static call, while UIStyle is set per job on
            // this core.
            LlCore.LlSetDlgboxMode(dialogMode);
            Core.LlSetOption(LlOption.UIStyle, uiStyle);

        }

        #region Static Methods for internal use
        private static Int32 GetHIWORD(Int32 Value)
        {
            // With 0x12345678 this returns 0x1234; the mask removes the sign bits that an
            // arithmetic shift copies in from negative values.
            return ((Value >> 16) & 0xFFFF);
        }

        private static Int32 GetLOWORD(Int32 Value)
        {
            // With 0x12345678 this returns 0x5678.
            return ((Value) & 0xFFFF);
        }
        internal static bool IsRunningInWebApp()
        {
            // Always returns false here.
            return false;
        }

        private static bool VerifyProjectType(LlProject projectFlag, LlProject projectFlagToCheck)
        {
            // Bits outside Type_Mask are dropped, and the rest must equal the checked flag
            // exactly.
            return (projectFlag & LlProject.Type_Mask) == projectFlagToCheck;
        }
        #endregion 
    }

}
