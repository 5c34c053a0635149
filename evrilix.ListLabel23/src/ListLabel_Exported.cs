/*
 * Turns notification messages from the native reporting engine into .NET events on the ListLabel
 * component. GeneralLlCallback receives a message id, a pointer argument and a user value. For
 * most ids it copies a native structure from the pointer into an event-args object, raises the
 * event through the matching protected virtual On method, and may copy the handler's changes back
 * to the same native memory. The handler's decision is encoded in the returned pointer-sized
 * value. It shares several pieces of state with the rest of the class: per-name handler tables for
 * user objects, the DesignerActions list, a table cache for filter translation and an unmanaged
 * help-text buffer.
 */
#region Using directives

using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Runtime.InteropServices;
using System.Security;
using System.Windows.Forms;
using System.Windows.Forms.Design;

using evrilix.ListLabel23.DesignerExtensions;
using evrilix.ListLabel23.DataProviders;

#endregion

namespace evrilix.ListLabel23
{
    public partial class ListLabel : Component, IDesignerObjectEnumeration, IDesignerFunctionEnumeration, IDisposable
    {
        #region Callback messages

        /// <summary>
        /// Message ids compared against nMsg in GeneralLlCallback. Each constant selects exactly
        /// one case, and an id that matches none of them falls through to the zero result.
        /// </summary>
        private const short CallbackDrawUserObject = 0;
        private const short CallbackEditUserObject = 1;
        private const short CallbackDrawTableLine = 10;
        private const short CallbackDrawTableField = 11;
        private const short CallbackEvaluate = 12;
        private const short CallbackDrawObject = 20;
        private const short CallbackDrawPage = 21;
        private const short CallbackDrawProject = 22;
        private const short CallbackShowHelp = 30;
        private const short CallbackEnableMenu = 31;
        private const short CallbackModifyMenu = 32;
        private const short CallbackSelectMenu = 33;
        private const short CallbackViewerButtonState = 34;
        private const short CallbackVariableHelpText = 35;
        private const short CallbackInfoMeter = 37;
        private const short CallbackViewerButtonClicked = 38;
        private const short CallbackHostPrinter = 40;
        private const short CallbackChangeDCPropertiesCreate = 52;
        private const short CallbackChangeDCPropertiesDoc = 53;
        private const short CallbackChangeDCPropertiesPage = 54;
        private const short CallbackModifyMetafile = 57;
        private const short CallbackPrintJobInfo = 58;
        private const short CallbackDelayedValue = 59;
        private const short CallbackSaveFilename = 61;
        private const short CallbackProjectLoaded = 63;
        private const short CallbackGetActionState = 64;
        private const short CallbackDesignerPrintJob = 66;
        private const short CallbackDrilldownJob = 67;
        private const short CallbackQueryDrilldownDenied = 68;
        private const short CallbackInplaceDesignerClosed = 73;
        private const short CallbackFrameHandle = 76;
        private const short CallbackTranslateFilterSyntax = 81;
        private const short CallbackReportParametersCollected = 82;
        private const short CallbackPageExportFinished = 83;
        private const short CallbackHyperlinkAction = 84;
        private const short CallbackSaveReportItemState = 85;
        private const short CallbackRestoreReportItemState = 86;
        private const short CallbackPrintProgress = 87;
        private const short CallbackTriggeredJobInUIThread = 88;
        private const short CallbackViewerPrintStart = 99;
        private const short CallbackViewerPrintPage = 100;
        private const short CallbackViewerPrintEnd = 101;
        private const short CallbackMetafilePage = 102;
        private const short CallbackQueryFileNameForExportJob = 103;
        private const short CallbackQueryObjectLoadAllowed = 104;
        private const short CallbackQueryFileNameReplacement = 105;
        private const short CallbackBeforeProjectImport = 106;
        private const short CallbackViewerActionResult = 107;
        private const short CallbackReportParametersCollectionFinished = 109;
        private const short CallbackExpressionError = 110;
        private const short CallbackPageExported = 111;
        /// <summary>
        /// The only id far outside the range of the others. Its case raises FailsFilter without
        /// reading lParam at all.
        /// </summary>
        private const short CallbackFailsFilter = 1000;

        #endregion Callback messages

        #region Notifications

        /// <summary>
        /// Returns IntPtr.Zero unless a case returns earlier, so a message that has no subscriber,
        /// or whose case only breaks, is answered with 0. Most cases test their event for null
        /// first, which skips marshaling and allocation when nobody listens. ModifyMetafile,
        /// GetActionState, DrilldownJob, QueryDrilldownDenied, InplaceDesignerClosed and
        /// TranslateFilterSyntax run without that check. Marshal.PtrToStructure copies the native
        /// data, so handler changes reach the native side only where a case calls
        /// Marshal.StructureToPtr afterwards.
        /// </summary>
        private IntPtr GeneralLlCallback(short nMsg, IntPtr lParam, int lUserParam)
        {
            switch (nMsg)
            {
                case CallbackDrawUserObject:
                    // Runs when either the general event or at least one name-specific handler
                    // exists, so registered handlers work even with no DrawUserObject subscriber.
                    if (DrawUserObject != null || _userObjects.Count > 0)
                    {
                        var u = new DrawUserObjectEventArgs((LlDrawUserObj)Marshal.PtrToStructure(lParam, typeof(LlDrawUserObj)), Core.NeedsScalingInCallback);
                        try
                        {
                            // The lookup key is the lower-cased object name, so an object named
                            // "Chart" is found under "chart". A matching entry replaces the
                            // general DrawUserObject event for that object, so the two are never
                            // both raised for one object.
                            if (_userObjects.Contains(u.Name.ToLower()))
                            {
                                ((DrawUserObjectHandler)_userObjects[u.Name.ToLower()]).Invoke(this, u);
                            }
                            else
                            {
                                OnDrawUserObject(u);
                            }
                            // Pending GDI+ drawing is flushed before control returns to the native
                            // caller. Then the handler's CallbackData is written over the
                            // structure at lParam.
                            u.Graphics.Flush();
                            Marshal.StructureToPtr(u.CallbackData, lParam, false);
                        }
                        finally { if (u != null) ((IDisposable)u).Dispose(); }
                    }
                    break;

                case CallbackEditUserObject:
                    // Same dispatch as drawing: a lower-cased name lookup in the dialog table
                    // first, the EditUserObject event otherwise. There is no Graphics here, so
                    // nothing is flushed before the write-back.
                    if (EditUserObject != null || _userObjectsDialogs.Count > 0)
                    {
                        var u = new EditUserObjectEventArgs((LlEditUserObj)Marshal.PtrToStructure(lParam, typeof(LlEditUserObj)));
                        try
                        {
                            if (_userObjectsDialogs.Contains(u.Name.ToLower()))
                            {
                                ((EditUserObjectHandler)_userObjectsDialogs[u.Name.ToLower()]).Invoke(this, u);
                            }
                            else
                            {
                                OnEditUserObject(u);
                            }
                            Marshal.StructureToPtr(u.CallbackData, lParam, false);
                        }
                        finally { if (u != null) ((IDisposable)u).Dispose(); }
                    }
                    break;

                case CallbackDrawTableLine:
                    if (DrawTableLine != null)
                    {
                        // The args are disposed as soon as the handler returns, so handlers must
                        // not keep them. Nothing is copied back, and the message is answered with
                        // 0.
                        using (var args = new DrawTableLineEventArgs((LlTableLine)Marshal.PtrToStructure(lParam, typeof(LlTableLine)), Core.NeedsScalingInCallback))
                        {
                            OnDrawTableLine(args);
                        }
                    }
                    break;

                case CallbackDrawTableField:
                    if (DrawTableField != null)
                    {
                        using (var args = new DrawTableFieldEventArgs((LlTableField)Marshal.PtrToStructure(lParam, typeof(LlTableField)), Core.NeedsScalingInCallback))
                        {
                            OnDrawTableField(args);
                        }
                    }
                    break;

                case CallbackEvaluate:
                    if (Evaluate != null)
                    {
                        // Evaluate args are not disposed. After the handler runs, whatever it set
                        // in CallbackData is copied into the native structure at lParam.
                        var args = new EvaluateEventArgs((LlExtFct)Marshal.PtrToStructure(lParam, typeof(LlExtFct)));
                        OnEvaluate(args);
                        Marshal.StructureToPtr(args.CallbackData, lParam, false);
                    }
                    break;

                case CallbackDrawObject:
                    if (DrawObject != null)
                    {
                        using (var args = new DrawObjectEventArgs((LlObject)Marshal.PtrToStructure(lParam, typeof(LlObject)), Core.NeedsScalingInCallback))
                        {
                            OnDrawObject(args);
                            // The hide flag is read before the write-back and returned as 1 (hide)
                            // or 0. Returning from inside the using block still disposes the args.
                            int hideObject = args.HideObject ? 1 : 0;
                            Marshal.StructureToPtr(args.CallbackData, lParam, false);
                            return (IntPtr)hideObject;
                        }
                    }
                    break;

                case CallbackDrawPage:
                    if (DrawPage != null)
                    {
                        using (var args = new DrawPageEventArgs((LlPage)Marshal.PtrToStructure(lParam, typeof(LlPage)), Core.NeedsScalingInCallback))
                        {
                            OnDrawPage(args);
                        }
                    }
                    break;

                case CallbackDrawProject:
                    if (DrawProject != null)
                    {
                        using (var args = new DrawProjectEventArgs((LlProjectStruct)Marshal.PtrToStructure(lParam, typeof(LlProjectStruct)), Core.NeedsScalingInCallback))
                        {
                            OnDrawProject(args);
                        }
                    }
                    break;

                case CallbackShowHelp:
                    if (ShowHelp != null)
                    {
                        // A fresh DesignerWindow is created for each message and disposed once the
                        // handler returns, so handlers should not hold on to it.
                        using (var designerWindow = new DesignerWindow())
                        {
                            // lParam packs two values, split by GetHIWORD and GetLOWORD. The high
                            // part is cast to LlHelpType and the low part is passed as the second
                            // argument.
                            var args = new ShowHelpEventArgs((LlHelpType)GetHIWORD((int)lParam), GetLOWORD((int)lParam), designerWindow);
                            OnShowHelp(args);
                            // Answers 1 only when a handler set IsProcessed, otherwise 0.
                            return args.IsProcessed ? (IntPtr)1 : IntPtr.Zero;
                        }
                    }
                    break;

                case CallbackEnableMenu:
                    if (EnableMenu != null)
                    {
                        using (var designerWindow = new DesignerWindow())
                        {
                            // EnableMenu and ModifyMenu hand the raw lParam to their args and
                            // always answer 0.
                            OnEnableMenu(new EnableMenuEventArgs(lParam, designerWindow));
                        }
                    }
                    break;

                case CallbackModifyMenu:
                    if (ModifyMenu != null)
                    {
                        using (var designerWindow = new DesignerWindow())
                        {
                            OnModifyMenu(new ModifyMenuEventArgs(lParam, designerWindow));
                        }
                    }
                    break;

                case CallbackSelectMenu:
                    // Registered designer actions get first pick. The first one whose MenuId
                    // equals lParam runs, and the message is answered with 1 without raising
                    // SelectMenu. If two actions share an id, only the earlier one in the list
                    // runs.
                    foreach (DesignerAction action in DesignerActions)
                    {
                        if (action.MenuId == (int)lParam)
                        {
                            action.OnExecuteAction(new EventArgs());
                            return (IntPtr)1;
                        }
                    }
                    if (SelectMenu != null)
                    {
                        using (var designerWindow = new DesignerWindow())
                        {
                            // Reached only when no designer action claimed the id. lParam is
                            // passed whole as the menu id.
                            var args = new SelectMenuEventArgs((int)lParam, designerWindow);
                            OnSelectMenu(args);
                            return args.IsProcessed ? (IntPtr)1 : IntPtr.Zero;
                        }
                    }
                    break;

                case CallbackViewerButtonState:
                    if (ViewerButtonState != null)
                    {
                        using (var viewerWindow = new ViewerWindow())
                        {
                            // The high part of lParam is passed first and the low part is cast to
                            // LlViewerButtonState. Whatever State the handler leaves, possibly
                            // unchanged, is returned as an int.
                            var args = new ViewerButtonStateEventArgs(GetHIWORD((int)lParam), (LlViewerButtonState)GetLOWORD((int)lParam), viewerWindow);
                            OnViewerButtonState(args);
                            return (IntPtr)(int)args.State;
                        }
                    }
                    break;

                case CallbackViewerButtonClicked:
                    if (ViewerButtonClicked != null)
                    {
                        using (var viewerWindow = new ViewerWindow())
                        {
                            // lParam is passed as one int, and 1 is returned only when IsProcessed
                            // is set.
                            var args = new ViewerButtonClickedEventArgs((int)lParam, viewerWindow);
                            OnViewerButtonClicked(args);
                            return args.IsProcessed ? (IntPtr)1 : IntPtr.Zero;
                        }
                    }
                    break;

                case CallbackExpressionError:
                    if (ExpressionError != null)
                    {
                        // Notification only: the structure is read, nothing is written back, and
                        // the answer stays 0.
                        var args = new ExpressionErrorEventArgs((NtfyExprErrorEx)Marshal.PtrToStructure(lParam, typeof(NtfyExprErrorEx)));
                        OnExpressionError(args);
                    }
                    break;

                case CallbackVariableHelpText:
                    if (VariableHelpText != null)
                    {
                        var args = new VariableHelpTextEventArgs(Marshal.PtrToStringUni(lParam));
                        OnVariableHelpText(args);
                        // The returned string must outlive this call, because the native side
                        // reads it through the returned pointer. It is therefore kept in a
                        // CoTaskMem buffer held in _varHelpText, and the previous buffer is freed
                        // here. Each returned pointer stays valid only until the next help-text
                        // request. A null HelpText makes StringToCoTaskMemUni return IntPtr.Zero.
                        if (_varHelpText != IntPtr.Zero)
                        {
                            Marshal.FreeCoTaskMem(_varHelpText);
                        }
                        _varHelpText = Marshal.StringToCoTaskMemUni(args.HelpText);
                        return _varHelpText;
                    }
                    break;

                case CallbackFailsFilter:
                    if (FailsFilter != null)
                    {
                        OnFailsFilter(new EventArgs());
                    }
                    break;

                case CallbackInfoMeter:
                    if (InfoMeter != null)
                    {
                        // The meter args are disposed once the handler returns, and the message is
                        // answered with 0.
                        using (var args = new InfoMeterEventArgs((LlMeterInfo)Marshal.PtrToStructure(lParam, typeof(LlMeterInfo))))
                        {
                            OnInfoMeter(args);
                        }
                    }
                    break;

                case CallbackHostPrinter:
                    if (HostPrinter != null)
                    {
                        // After CallbackData is copied back, the handler's ResultValue becomes the
                        // return value. This is the only LlPrinter case with a non-zero answer.
                        var args = new HostPrinterEventArgs((LlPrinter)Marshal.PtrToStructure(lParam, typeof(LlPrinter)));
                        OnHostPrinter(args);
                        Marshal.StructureToPtr(args.CallbackData, lParam, false);
                        return (IntPtr)args.ResultValue;
                    }
                    break;

                case CallbackChangeDCPropertiesCreate:
                    if (ChangeDCPropertiesCreate != null)
                    {
                        // The three DC property messages share the LlPrinter layout. Each one
                        // copies CallbackData back but leaves the answer at 0.
                        var args = new ChangeDCPropertiesCreateEventArgs((LlPrinter)Marshal.PtrToStructure(lParam, typeof(LlPrinter)));
                        OnChangeDCPropertiesCreate(args);
                        Marshal.StructureToPtr(args.CallbackData, lParam, false);
                    }
                    break;

                case CallbackChangeDCPropertiesDoc:
                    if (ChangeDCPropertiesDoc != null)
                    {
                        var args = new ChangeDCPropertiesDocEventArgs((LlPrinter)Marshal.PtrToStructure(lParam, typeof(LlPrinter)));
                        OnChangeDCPropertiesDoc(args);
                        Marshal.StructureToPtr(args.CallbackData, lParam, false);
                    }
                    break;

                case CallbackChangeDCPropertiesPage:
                    if (ChangeDCPropertiesPage != null)
                    {
                        var args = new ChangeDCPropertiesPageEventArgs((LlPrinter)Marshal.PtrToStructure(lParam, typeof(LlPrinter)));
                        OnChangeDCPropertiesPage(args);
                        Marshal.StructureToPtr(args.CallbackData, lParam, false);
                    }
                    break;

                case CallbackPrintJobInfo:
                    if (PrintJobInfo != null)
                    {
                        // Handlers only read job information here. Nothing from the args is
                        // written back.
                        var args = new PrintJobInfoEventArgs((LlPrintJobInfo)Marshal.PtrToStructure(lParam, typeof(LlPrintJobInfo)));
                        OnPrintJobInfo(args);
                    }
                    break;

                case CallbackSaveFilename:
                    if (SaveFilename != null)
                    {
                        // The file name is read as a UTF-16 string and handed over by value. The
                        // args get no pointer, so a changed name cannot reach the native side.
                        OnSaveFilename(new SaveFilenameEventArgs(Marshal.PtrToStringUni(lParam), true));
                    }
                    break;

                case CallbackModifyMetafile:
                    // Raised with the raw lParam and no subscriber check; OnModifyMetafile
                    // receives every such message.
                    OnModifyMetafile(new ModifyMetafileEventArgs(lParam));
                    break;

                case CallbackMetafilePage:
                    if (NotifyMetafilePage != null)
                    {
                        OnNotifyMetafilePage(new NotifyEmfPageEventArgs((LlNtfyEMFHandle)Marshal.PtrToStructure(lParam, typeof(LlNtfyEMFHandle))));
                    }
                    break;

                case CallbackDelayedValue:
                    if (DelayedValue != null)
                    {
                        // When a subscriber exists, the handler's DelayedValue is written over the
                        // native structure. The message is answered with 1 whether or not anyone
                        // listens.
                        var args = new DelayedValueEventArgs((LlDelayedValue)Marshal.PtrToStructure(lParam, typeof(LlDelayedValue)));
                        OnDelayedValue(args);
                        Marshal.StructureToPtr(args.DelayedValue, lParam, false);
                    }
                    return (IntPtr)1;

                case CallbackProjectLoaded:
                    // Only a zero lParam raises ProjectLoaded. Any other value is ignored.
                    if ((int)lParam == 0 && ProjectLoaded != null)
                    {
                        OnProjectLoaded(new EventArgs());
                    }
                    break;

                case CallbackGetActionState:
                    {
                        // The menu id sits in the upper 16 bits. For example, lParam 0x00070002
                        // masks to 0x00070000 and shifts to 7. The uint cast makes the shift
                        // logical, so a set top bit cannot sign-extend into the id.
                        int menuId = (int)(((uint)(int)lParam & 0xFFFF0000u) >> 16);
                        foreach (DesignerAction action in DesignerActions)
                        {
                            if (menuId == action.MenuId)
                            {
                                // Each matching action starts from LlActionState.Enabled and may
                                // change it in OnGetActionState. The first action with that id
                                // decides the answer, and an id that no action claims is answered
                                // with 1.
                                var args = new GetActionStateEventArgs(LlActionState.Enabled);
                                action.OnGetActionState(args);
                                return (IntPtr)(int)args.ActionState;
                            }
                        }
                        return (IntPtr)1;
                    }

                case CallbackDesignerPrintJob:
                    if (DesignerPrintJob != null)
                    {
                        // The handler's ReturnValue becomes the answer. Without a subscriber the
                        // message is answered with 0.
                        var args = new DesignerPrintJobEventArgs((LlDesignerPrintJobInfo)Marshal.PtrToStructure(lParam, typeof(LlDesignerPrintJobInfo)));
                        OnDesignerPrintJob(args);
                        return (IntPtr)args.ReturnValue;
                    }
                    break;

                case CallbackDrilldownJob:
                    {
                        // There is no subscriber check, so OnDrilldownJob is called for every such
                        // message and its ReturnValue is returned.
                        var args = new DrilldownJobEventArgs((LlDrilldownJobInfo)Marshal.PtrToStructure(lParam, typeof(LlDrilldownJobInfo)));
                        OnDrilldownJob(args);
                        return (IntPtr)args.ReturnValue;
                    }

                case CallbackQueryDrilldownDenied:
                    // Answers 1 while Core reports drilldown as denied, 0 otherwise.
                    if (Core.IsDrilldownDenied)
                    {
                        return (IntPtr)1;
                    }
                    return IntPtr.Zero;

                case CallbackInplaceDesignerClosed:
                    // In-place designer state is reset before subscribers are told.
                    // LlDesignerAddAction is called with zero and empty arguments,
                    // RemoveLLXBase(true) runs, and several options are set back to 0.
                    Core.LlDesignerAddAction(0, 0, string.Empty, string.Empty, string.Empty, 0, IntPtr.Zero);
                    RemoveLLXBase(true);
                    // Removing a delegate that was never added does nothing, so this line has no
                    // effect when AutoDesignerPrintJobHandler is not attached.
                    DesignerPrintJob -= new DesignerPrintJobHandler(AutoDesignerPrintJobHandler);
                    Core.LlSetOption(LlOption.DesignerPreviewParameter, 0);
                    Core.LlSetOption(LlOption.DesignerExportParameter, 0);
                    Core.LlSetOption(172, 0);
                    // Raised last, so subscribers already see the reset options and the detached
                    // handler.
                    OnInplaceDesignerClosed(new EventArgs());
                    break;

                case CallbackTranslateFilterSyntax:
                    {
                        // There are three early exits, each answering 0. They apply when there is
                        // no provider, when a DbConnectionDataProvider reports no advanced
                        // filtering, or when the table does not implement IAdvancedFiltering.
                        IDataProvider provider = GetDataProvider();
                        if (provider == null)
                        {
                            return IntPtr.Zero;
                        }
                        var dbProvider = provider as DbConnectionDataProvider;
                        if (dbProvider != null && !dbProvider.SupportsAdvancedFiltering)
                        {
                            return IntPtr.Zero;
                        }
                        var expression = (LlExpressionToHostExpression)Marshal.PtrToStructure(lParam, typeof(LlExpressionToHostExpression));
                        evrilix.ListLabel23.DataProviders.ITable table = null;
                        // Tables are fetched once per name and kept in
                        // _tableCacheForTranslateFilterSyntax, so later requests for the same
                        // table skip provider.GetTable. A null table is cached as well, so that
                        // name keeps answering 0 without asking the provider again.
                        if (!_tableCacheForTranslateFilterSyntax.TryGetValue(expression.TableName, out table))
                        {
                            table = provider.GetTable(expression.TableName);
                            _tableCacheForTranslateFilterSyntax.Add(expression.TableName, table);
                        }
                        var filtering = table as IAdvancedFiltering;
                        if (filtering == null)
                        {
                            return IntPtr.Zero;
                        }
                        try
                        {
                            // Each VARIANT pointer in the structure is wrapped so its value can be
                            // read as an object. All four argument slots are read, and
                            // ArgumentCount is passed alongside them.
                            var nameWrapper = new NativeVariantWrapper(expression.Name);
                            var resultWrapper = new NativeVariantWrapper(expression.Result);
                            var argument1 = new NativeVariantWrapper(expression.Argument1);
                            var argument2 = new NativeVariantWrapper(expression.Argument2);
                            var argument3 = new NativeVariantWrapper(expression.Argument3);
                            var argument4 = new NativeVariantWrapper(expression.Argument4);
                            object[] arguments = new object[] { argument1.Object, argument2.Object, argument3.Object, argument4.Object };
                            object name = nameWrapper.Object;
                            // The name is passed by ref, so the filter may replace it. The result
                            // and the possibly new name are assigned back into their wrappers, and
                            // 1 is returned.
                            resultWrapper.Object = filtering.TranslateFilterSyntax((LlExpressionPart)expression.Part, ref name, expression.ArgumentCount, arguments);
                            nameWrapper.Object = name;
                            nameWrapper.Dispose();
                            resultWrapper.Dispose();
                            return (IntPtr)1;
                        }
                        catch (Exception ex)
                        {
                            // An exception from wrapping or translating is logged and answered
                            // with 0. It does not propagate into the native caller.
                            LoggingHelper.LogExceptionDetails(ex, Logger);
                            return IntPtr.Zero;
                        }
                    }

                case CallbackHyperlinkAction:
                    if (HandleHyperlinkAction != null)
                    {
                        var args = new HyperLinkClickedEventArgs((LlHyperLinkClicked)Marshal.PtrToStructure(lParam, typeof(LlHyperLinkClicked)));
                        OnHandleHyperlinkAction(args);
                        args.Dispose();
                        Marshal.StructureToPtr(args.CallbackData, lParam, false);
                        // The handler's ReturnValue is the answer, returned after CallbackData is
                        // copied back to lParam.
                        return (IntPtr)args.ReturnValue;
                    }
                    break;

                case CallbackViewerPrintStart:
                    if (ViewerPrint != null)
                    {
                        // The three viewer print messages share one event and one structure
                        // layout. Only the LlViewerPrintEvent value tells Start, Page and End
                        // apart.
                        OnViewerPrint(new ViewerPrintEventArgs((ViewerPrintCallbackData)Marshal.PtrToStructure(lParam, typeof(ViewerPrintCallbackData)), LlViewerPrintEvent.Start));
                    }
                    break;

                case CallbackViewerPrintPage:
                    if (ViewerPrint != null)
                    {
                        OnViewerPrint(new ViewerPrintEventArgs((ViewerPrintCallbackData)Marshal.PtrToStructure(lParam, typeof(ViewerPrintCallbackData)), LlViewerPrintEvent.Page));
                    }
                    break;

                case CallbackViewerPrintEnd:
                    if (ViewerPrint != null)
                    {
                        OnViewerPrint(new ViewerPrintEventArgs((ViewerPrintCallbackData)Marshal.PtrToStructure(lParam, typeof(ViewerPrintCallbackData)), LlViewerPrintEvent.End));
                    }
                    break;

                case CallbackPrintProgress:
                    // Progress is raised only in DataBindingMode.Eager or a higher mode, and only
                    // for non-negative lParam, which becomes the progress value. The text passed
                    // by ref is discarded, and the message is always answered with 0.
                    if (DataBindingMode >= DataBindingMode.Eager && NotifyProgress != null)
                    {
                        string progressText = string.Empty;
                        if ((int)lParam >= 0)
                        {
                            var args = new NotifyProgressEventArgs(ref progressText, (int)lParam, NotifyProgressEventType.PrintProgress);
                            OnNotifyProgress(args);
                        }
                    }
                    return IntPtr.Zero;

                case CallbackTriggeredJobInUIThread:
                    if (TriggeredJobInUIThread != null)
                    {
                        // lParam is passed as an int, and the answer is always 0.
                        OnTriggeredJobInUIThread(new TriggeredJobInUIThreadEventArgs((int)lParam));
                    }
                    return IntPtr.Zero;

                case CallbackQueryFileNameForExportJob:
                    if (QueryFileNameForExportJob != null)
                    {
                        // lParam points at a VARIANT holding the file name. The handler's FileName
                        // is stored back into it and 1 is returned, while no subscriber means 0.
                        var fileNameWrapper = new NativeVariantWrapper(lParam);
                        var args = new QueryFileNameForExportJobEventArgs(fileNameWrapper.Object.ToString());
                        OnQueryFileNameForExportJob(args);
                        fileNameWrapper.Object = args.FileName;
                        fileNameWrapper.Dispose();
                        return (IntPtr)1;
                    }
                    return IntPtr.Zero;

                case CallbackQueryObjectLoadAllowed:
                    if (QueryObjectLoadAllowed != null)
                    {
                        var args = new QueryObjectLoadAllowedEventArgs(lParam);
                        // Raised directly rather than through an On method. Returns 1 when
                        // SuppressLoading is set, 0 otherwise.
                        QueryObjectLoadAllowed(this, args);
                        return (IntPtr)(args.SuppressLoading ? 1 : 0);
                    }
                    break;

                case CallbackQueryFileNameReplacement:
                    if (QueryFileNameReplacement != null)
                    {
                        var args = new QueryFileNameReplacementEventArgs(lParam);
                        QueryFileNameReplacement(this, args);
                        // Answers 1 only when the handler changed the path or repository id;
                        // otherwise the case falls through to 0.
                        if (args.HasModifiedFilepathOrRepositoryId)
                        {
                            return (IntPtr)1;
                        }
                    }
                    break;

                case CallbackBeforeProjectImport:
                    if (BeforeProjectImport != null)
                    {
                        var importInfo = (LlNtfyHostImport)Marshal.PtrToStructure(lParam, typeof(LlNtfyHostImport));
                        var args = new BeforeProjectImportEventArgs(importInfo);
                        BeforeProjectImport(this, args);
                        // There are three results. CancelImport gives 2, and a null or empty
                        // FilepathForImport gives 0. Otherwise the path is written into the
                        // VARIANT at ItemPath, the structure is copied back, and 1 is returned.
                        if (args.CancelImport)
                        {
                            return (IntPtr)2;
                        }
                        if (string.IsNullOrEmpty(args.FilepathForImport))
                        {
                            return IntPtr.Zero;
                        }
                        Marshal.GetNativeVariantForObject(args.FilepathForImport, importInfo.ItemPath);
                        Marshal.StructureToPtr(importInfo, lParam, false);
                        return (IntPtr)1;
                    }
                    break;

                case CallbackViewerActionResult:
                    if (ViewerActionResult != null)
                    {
                        // Notification only; nothing is written back and the answer is 0.
                        var c = new ViewerActionResultEventArgs((LsNtfyAction)Marshal.PtrToStructure(lParam, typeof(LsNtfyAction)));
                        OnViewerActionResult(c);
                    }
                    break;

                case CallbackSaveReportItemState:
                    if (SaveReportStateItem != null)
                    {
                        // Answers 1 whenever a subscriber exists, without copying anything back.
                        var c = new ReportStateItemEventArgs((LlNtfyReportStateItem)Marshal.PtrToStructure(lParam, typeof(LlNtfyReportStateItem)));
                        SaveReportStateItem(this, c);
                        return (IntPtr)1;
                    }
                    break;

                case CallbackRestoreReportItemState:
                    if (RestoreReportStateItem != null)
                    {
                        // StateObject is cast to NativeVariantWrapper without a check, so it must
                        // be one or the cast throws InvalidCastException. SaveValue stores
                        // whatever the handler left in it into the structure's stateObject slot.
                        var s = (LlNtfyReportStateItem)Marshal.PtrToStructure(lParam, typeof(LlNtfyReportStateItem));
                        var c = new ReportStateItemEventArgs(s);
                        RestoreReportStateItem(this, c);
                        ((NativeVariantWrapper)c.StateObject).SaveValue(s.stateObject);
                        return (IntPtr)1;
                    }
                    break;

                case CallbackPageExportFinished:
                    if (PageExportFinished != null)
                    {
                        // Raised directly with a copy of the exporter structure; the answer stays
                        // 0.
                        PageExportFinished(this, new PageExportFinishedEventArgs((LlNtfyExporterPageFinished)Marshal.PtrToStructure(lParam, typeof(LlNtfyExporterPageFinished))));
                    }
                    break;

                case CallbackPageExported:
                    if (PageExported != null)
                    {
                        // Raised directly with a copy of the page structure; nothing is written
                        // back.
                        PageExported(this, new PageExportedEventArgs((LlNtfyPageExported)Marshal.PtrToStructure(lParam, typeof(LlNtfyPageExported))));
                    }
                    break;

                case CallbackReportParametersCollected:
                    if (ReportParametersCollected != null)
                    {
                        LlNtfyReportparametersCollected nrp = (LlNtfyReportparametersCollected)Marshal.PtrToStructure(lParam, typeof(LlNtfyReportparametersCollected));
                        // A zero content stream pointer short-circuits the case. The suppress
                        // value is returned and the event is not raised.
                        if (nrp.streamRPContents == IntPtr.Zero)
                        {
                            return (IntPtr)(int)NtfyReportParametersCallbackReturnType.SupressInvalidRefeshFilterDialog;
                        }
                        // The args also receive this component. The handler's ReturnType, cast to
                        // int, is the answer.
                        var rpc = new ReportParametersCollectedEventArgs(nrp, this);
                        ReportParametersCollected(this, rpc);
                        return (IntPtr)(int)rpc.ReturnType;
                    }
                    break;

                case CallbackReportParametersCollectionFinished:
                    if (ReportParametersCollectionFinished != null)
                    {
                        LlNtfyReportparametersCollected nrp = (LlNtfyReportparametersCollected)Marshal.PtrToStructure(lParam, typeof(LlNtfyReportparametersCollected));
                        // Same guard and result mapping as ReportParametersCollected, but the
                        // ReportParametersCollectionFinished event is raised instead.
                        if (nrp.streamRPContents == IntPtr.Zero)
                        {
                            return (IntPtr)(int)NtfyReportParametersCallbackReturnType.SupressInvalidRefeshFilterDialog;
                        }
                        var rpc = new ReportParametersCollectedEventArgs(nrp, this);
                        ReportParametersCollectionFinished(this, rpc);
                        return (IntPtr)(int)rpc.ReturnType;
                    }
                    break;

                case CallbackFrameHandle:
                    if (NotifyFrameHandle != null)
                    {
                        // The raw lParam is handed to the args; the answer stays 0.
                        var e = new NotifyFrameHandleEventArgs(lParam);
                        NotifyFrameHandle(this, e);
                    }
                    break;
            }
            // Default answer for ids without a case and for every case that breaks.
            return IntPtr.Zero;
        }

        #endregion Notifications

        #region PreviewCallback

        /// <summary>
        /// Raises the DefineVariables event.
        /// </summary>
        protected virtual void OnDefineVariables(DefineElementsEventArgs e)
        {
            // The null check makes this a no-op without subscribers. An override that skips the
            // base call stops the event from reaching them.
            if (DefineVariables != null)
            {
                DefineVariables(this, e);
            }
        }

        /// <summary>
        /// Raises the DefineFields event.
        /// </summary>
        protected virtual void OnDefineFields(DefineElementsEventArgs e)
        {
            // Same pattern as OnDefineVariables, raising DefineFields with the given args.
            if (DefineFields != null)
            {
                DefineFields(this, e);
            }
        }

        /// <summary>
        /// Raises the DefinePrintOptions event.
        /// </summary>
        protected virtual void OnDefinePrintOptions(EventArgs e)
        {
            // Raises DefinePrintOptions only when at least one handler is attached.
            if (DefinePrintOptions != null)
            {
                DefinePrintOptions(this, e);
            }
        }

        /// <summary>
        /// Raises the FailsFilter event.
        /// </summary>
        protected virtual void OnFailsFilter(EventArgs e)
        {
            // GeneralLlCallback calls this for the FailsFilter message with a fresh EventArgs and
            // reads nothing back.
            if (FailsFilter != null)
            {
                FailsFilter(this, e);
            }
        }

        /// <summary>
        /// Raises the DrawUserObject event.
        /// </summary>
        protected virtual void OnDrawUserObject(DrawUserObjectEventArgs e)
        {
            // Reached only for user objects that have no name-specific handler, because
            // GeneralLlCallback routes those directly.
            if (DrawUserObject != null)
            {
                DrawUserObject(this, e);
            }
        }

        /// <summary>
        /// Raises the EditUserObject event.
        /// </summary>
        protected virtual void OnEditUserObject(EditUserObjectEventArgs e)
        {
            // Reached only for user objects without an entry in the dialog handler table.
            if (EditUserObject != null)
            {
                EditUserObject(this, e);
            }
        }

        /// <summary>
        /// Raises the ShowHelp event.
        /// </summary>
        protected virtual void OnShowHelp(ShowHelpEventArgs e)
        {
            if (ShowHelp != null)
            {
                // Handlers mark the help as handled by setting IsProcessed, which
                // GeneralLlCallback turns into 1.
                ShowHelp(this, e);
            }
        }

        /// <summary>
        /// Raises the EnableMenu event.
        /// </summary>
        protected virtual void OnEnableMenu(EnableMenuEventArgs e)
        {
            if (EnableMenu != null)
            {
                // The DesignerWindow on the args is disposed when the callback case ends.
                EnableMenu(this, e);
            }
        }

        /// <summary>
        /// Raises the ModifyMenu event.
        /// </summary>
        protected virtual void OnModifyMenu(ModifyMenuEventArgs e)
        {
            if (ModifyMenu != null)
            {
                // The args carry the raw lParam from the native caller and a short-lived
                // DesignerWindow.
                ModifyMenu(this, e);
            }
        }

        /// <summary>
        /// Raises the SelectMenu event.
        /// </summary>
        protected virtual void OnSelectMenu(SelectMenuEventArgs e)
        {
            if (SelectMenu != null)
            {
                // Only reached when no designer action matched the menu id. IsProcessed decides
                // the answer.
                SelectMenu(this, e);
            }
        }

        /// <summary>
        /// Raises the ViewerButtonState event.
        /// </summary>
        protected virtual void OnViewerButtonState(ViewerButtonStateEventArgs e)
        {
            if (ViewerButtonState != null)
            {
                // The State left on the args after this returns is what GeneralLlCallback sends
                // back.
                ViewerButtonState(this, e);
            }
        }

        /// <summary>
        /// Raises the ViewerButtonClicked event.
        /// </summary>
        protected virtual void OnViewerButtonClicked(ViewerButtonClickedEventArgs e)
        {
            if (ViewerButtonClicked != null)
            {
                // IsProcessed set here becomes 1 in the callback's answer.
                ViewerButtonClicked(this, e);
            }
        }

        /// <summary>
        /// Raises the VariableHelpText event.
        /// </summary>
        protected virtual void OnVariableHelpText(VariableHelpTextEventArgs e)
        {
            if (VariableHelpText != null)
            {
                // Handlers set HelpText; GeneralLlCallback copies it into unmanaged memory after
                // this returns.
                VariableHelpText(this, e);
            }
        }

        /// <summary>
        /// Raises the ExpressionError event.
        /// </summary>
        protected virtual void OnExpressionError(ExpressionErrorEventArgs e)
        {
            if (ExpressionError != null)
            {
                // Receives a copy of the error structure; handler changes are not written back.
                ExpressionError(this, e);
            }
        }

        /// <summary>
        /// defines the logic to be used
        /// </summary>
        protected virtual void OnDrawTableLine(DrawTableLineEventArgs e)
        {
            if (DrawTableLine != null)
            {
                // The args are disposed right after this returns, so handlers must not keep them.
                DrawTableLine(this, e);
            }
        }

        /// <summary>
        /// defines the logic to be used
        /// </summary>
        protected virtual void OnDrawTableField(DrawTableFieldEventArgs e)
        {
            if (DrawTableField != null)
            {
                // Like OnDrawTableLine, the args are disposed after this returns and nothing is
                // copied back.
                DrawTableField(this, e);
            }
        }

        /// <summary>
        /// defines the logic to be used
        /// </summary>
        protected virtual void OnEvaluate(EvaluateEventArgs e)
        {
            if (Evaluate != null)
            {
                // Values set on CallbackData here are copied back to native memory by the caller.
                Evaluate(this, e);
            }
        }

        /// <summary>
        /// Raises the ChangeDCPropertiesCreate event.
        /// </summary>
        protected virtual void OnChangeDCPropertiesCreate(ChangeDCPropertiesCreateEventArgs e)
        {
            if (ChangeDCPropertiesCreate != null)
            {
                // CallbackData changed here is written over the native printer structure after
                // this returns.
                ChangeDCPropertiesCreate(this, e);
            }
        }

        /// <summary>
        /// Raises the ChangeDCPropertiesPage event.
        /// </summary>
        protected virtual void OnChangeDCPropertiesPage(ChangeDCPropertiesPageEventArgs e)
        {
            if (ChangeDCPropertiesPage != null)
            {
                // Handler changes to CallbackData reach the native side through the write-back in
                // GeneralLlCallback.
                ChangeDCPropertiesPage(this, e);
            }
        }

        /// <summary>
        /// Raises the ChangeDCPropertiesDoc event.
        /// </summary>
        protected virtual void OnChangeDCPropertiesDoc(ChangeDCPropertiesDocEventArgs e)
        {
            if (ChangeDCPropertiesDoc != null)
            {
                // Same write-back rule as the other DC property events.
                ChangeDCPropertiesDoc(this, e);
            }
        }

        /// <summary>
        /// Raises the InfoMeter event.
        /// </summary>
        protected virtual void OnInfoMeter(InfoMeterEventArgs e)
        {
            if (InfoMeter != null)
            {
                // The meter args are disposed once this returns.
                InfoMeter(this, e);
            }
        }

        /// <summary>
        /// Raises the PrintJobInfo event.
        /// </summary>
        protected virtual void OnPrintJobInfo(PrintJobInfoEventArgs e)
        {
            if (PrintJobInfo != null)
            {
                // Nothing from these args is copied back to the native side.
                PrintJobInfo(this, e);
            }
        }

        /// <summary>
        /// defines the logic to be used
        /// </summary>
        protected virtual void OnDrawProject(DrawProjectEventArgs e)
        {
            if (DrawProject != null)
            {
                // The project args are disposed after this returns and nothing is written back.
                DrawProject(this, e);
            }
        }

        #endregion PreviewCallback
    }
}
