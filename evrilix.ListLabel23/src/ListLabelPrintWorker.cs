/*
 * Runs a print or export that the designer requests on a worker thread, using a cloned LlCore
 * registered for that thread or for a negative single-thread id. The host first calls SetEventArgs
 * to copy the job options, then runs Print on the worker. Several wait handles coordinate the
 * threads: _threadStarted, _waitForPrintStarted, _waitForPrintFinished and the native event in the
 * options. The native event is set once when the print begins and again when it ends. Abort waits
 * until the print has got far enough for jobHandle to be valid, and Dispose releases every waiter
 * before closing the handles.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace evrilix.ListLabel23 {
    internal class ListLabelPrintWorker : ListLabelWorkerBase, IDisposable {
        public ListLabelPrintWorker(ListLabel parentComponent) {
            _parent = parentComponent;
            // Manual reset and unsignaled, so WaitForThreadStart blocks until Print signals it and
            // then stays open for every later waiter.
            _threadStarted = new EventWaitHandle(false, EventResetMode.ManualReset);
        }

        internal int GetThreadState() {
            // Returns the LlJobState value as an int: 0 when stopped and 2 while Print is running.
            return (int)_threadJobState;
        }

        public void WaitForThreadStart() {
            _threadStarted.WaitOne();
        }

        public void WaitForPrintFinished() {
            // The lock keeps Dispose from closing the handle while a wait is in progress. Dispose
            // sets the event before taking this lock, which releases any waiter first.
            lock (_waitHandleDisposeProtectionLock) {
                if (_waitForPrintFinished != null) {
                    _waitForPrintFinished.WaitOne();
                }
            }
        }

        public bool IsExporting {
            get {
                return _doExport;
            }
        }

        private object _thisLock = new object();
        /// <summary>
        /// Starts signaled, so WaitForPrintFinished returns at once if no print has run yet.
        /// </summary>
        private EventWaitHandle _waitForPrintFinished = new EventWaitHandle(true, EventResetMode.ManualReset);
        /// <summary>
        /// Set once the print defines its options, or when Print ends, or on Dispose. Abort waits
        /// on it so it cannot abort before the job exists.
        /// </summary>
        private EventWaitHandle _waitForPrintStarted = new EventWaitHandle(false, EventResetMode.ManualReset);
        private readonly object _waitHandleDisposeProtectionLock = new object();

        public void SetEventArgs(DesignerPrintJobEventArgs e) {
            // Print holds the same lock for its whole run, so calling this during a print blocks
            // until that print has finished.
            lock (_thisLock) {
                //Store for printing in worker thread
                _options = new DesignerPrintJobOptions();
                _options.ProjectFile = e.ProjectFileName;
                _options.OriginalProjectFile = e.OriginalProjectFileName;
                _options.ControlHandle = e.ControlHandle;
                _options.EventHandle = e.EventHandle;
                _options.PageCount = e.PageCount;

                _options.ShowFileSelect = false; //always handle explicitly in project
                _options.FixedExportFormat = e.FixedExportFormat;
                _options.SuppressDialog = e.SuppressDialog;


                // Export mode is chosen only for StartExport. Every other designer function is
                // treated as a preview.
                if (e.Function == LlDesignerPrintJob.StartExport) {
                    _doExport = true;
                } else {
                    _doExport = false;
                }
            }
        }

        public void FinalizePrinting() {
            Abort();
        }

        public void Abort() {
            // This first check skips the wait when nothing is running. The check after the wait is
            // repeated because the print may have ended while this thread was blocked.
            if (_threadJobState != LlJobState.Stopped) {
                lock (_waitHandleDisposeProtectionLock) {
                    if (_waitForPrintStarted != null) {
                        _waitForPrintStarted.WaitOne();
                    }
                }

                if (_threadJobState != LlJobState.Stopped) {
                    // The native abort entry point matches the process bitness. Any other process
                    // type throws instead of calling into native code.
                    switch (LlCore.CurrentProcessType) {
                        case LlCore.ProcessType.pt32Bit:
                            NativeMethods.LlPrintAbort32(jobHandle);
                            break;
                        case LlCore.ProcessType.pt64Bit:
                            NativeMethods.LlPrintAbort64(jobHandle);
                            break;
                        default:
                            throw new PlatformNotSupportedException("Platform not supported by List & Label");
                    }
                }
            }
        }

        protected void ReleasePreviewControl(bool alsoEmptyPreviewControl) {
            // Always passes a null window. The second argument is 0 when the control should also
            // be emptied and 1 otherwise.
            _parent.Core.LlAssociatePreviewControl(IntPtr.Zero, alsoEmptyPreviewControl ? 0 : 1);
        }

        public void Print() {
            try {
                CreateDebugSinkForWorkerThread();
                NativeMethods.PostMessage(_options.ControlHandle, 1059u, IntPtr.Zero, IntPtr.Zero);


                lock (_thisLock) {
                    _waitForPrintStarted.Reset();

                    _threadJobState = LlJobState.Running;

                    // Clone Core instance to prepare for parallel printing (will be disposed when print job is finished)
                    if (!_parent.ForceSingleThread) {
                        // The clone is keyed by the worker's managed thread id, or by a negative
                        // single-thread id when ForceSingleThread is set. The finally block below
                        // disposes the same key.
                        _parent.SetCoreForThreadId(Thread.CurrentThread.ManagedThreadId, new LlCore(_parent.InternalCore(false)));
                    }
                    else {
                        _parent.SetCoreForThreadId(this.SingleThreadId, new LlCore(_parent.InternalCore(false)));
                    }

                    //seems this is required since the object's core instance has changed in IntPrintDesigner() and setting Options
                    //property needs the corresponding backup of the instances while printing to reset them
                    _parent.Core.Options = _options;
                    // Captured under the lock so that Abort can use this job's handle from another
                    // thread.
                    jobHandle = _parent.Core.Handle;

                    // Send signal to call print function in host thread
                    NativeMethods.SetEvent(_options.EventHandle);
                    // Reset before the start signal, so a host waiting for the print to finish
                    // cannot see the signal left over from an earlier run.
                    _waitForPrintFinished.Reset();
                    // Signal that the worker thread has started
                    _threadStarted.Set();

                    // Need to disable storage compression temporarily - otherwise opening preview file 
                    // would cause compression and thus writing to file in main thread of the application,
                    // blocking UI and performance
                    bool storageCompressionBackup = _parent.CompressStorage;

                    // These settings are applied to the cloned core just installed for this
                    // thread, not to the parent's main instance.
                    _parent.Core.LlSetOption(LlOption.NoNoTableCheck, 1);
                    _parent.Core.ParentHandle = _options.ControlHandle;

                    // The handler sets _waitForPrintStarted once the print reaches option setup.
                    // It is unsubscribed in finally so later prints do not call into this worker.
                    _parent.DefinePrintOptions += parent_DefinePrintOptions;
                    _parent.Core.LlSetOptionString(LlOptionString.OriginalProjectFileName, _options.OriginalProjectFile);

                    if (!_doExport) {
                        // Link LL preview to .net preview control
                        _parent.Core.LlAssociatePreviewControl(_options.ControlHandle, 1);
                        _options.ShowPrintOptions = false;
                        _options.BoxType = LlBoxType.None;
                        _options.Destination = LlPrintMode.PreviewControl;

                        _parent.IncrementalPreview = true;
                        _parent.CompressStorage = false;
                        // The temporary preview is split into a file name and a directory because
                        // the core takes these through two separate calls.
                        string sTempFile = LlCore.LlGetTempFileName("~", "ll", 0);
                        _parent.Core.LlSetOptionString(LlOptionString.PreviewFileName, Path.GetFileName(sTempFile));
                        _parent.Core.LlPreviewSetTempPath(Path.GetDirectoryName(sTempFile));
                    } else {
                        _options.ShowPrintOptions = true;
                        _options.BoxType = LlBoxType.StandardAbort;
                        _options.Destination = LlPrintMode.Export;

                        _parent.Core.LlSetOptionString(LlOptionString.PreviewFileName, string.Empty);
                        _parent.Core.LlPreviewSetTempPath(string.Empty);

                        string sExports = _parent.Core.LlGetOptionString(LlOptionString.Exports_Allowed);
                        // Removes every "PRV;" entry so preview is not offered as an export
                        // target. For example "A;PRV;B;" becomes "A;B;".
                        sExports = sExports.Replace("PRV;", string.Empty);
                        _parent.Core.LlSetOptionString(LlOptionString.Exports_Allowed, sExports);
                    }
                    try {
                        _waitForPrintFinished.Reset();
                        _parent.Print();
                    } catch (Exception ex) {
                        // A user abort or a no-data condition ends the run silently. Any other
                        // exception empties the preview control in preview mode, is logged and is
                        // shown to the user.
                        if (!(ex is LL_User_Aborted_Exception) && !(ex is LL_NoData_Exception)) {
                            if (!_doExport) ReleasePreviewControl(true);
                            LoggingHelper.LogExceptionDetails(ex, _parent.Logger);
                            CtlHelper.CtlMessageBoxEx(_options.ControlHandle, ex.Message, string.Empty, 48, -1);
                        }
                    } finally {
                        _parent.DefinePrintOptions -= parent_DefinePrintOptions;

                        //return to main core instance & cleanup worker instance
                        _parent.Core.Options = null;
                        // Restores the compression setting that was turned off for preview,
                        // whether the print succeeded or not.
                        _parent.CompressStorage = storageCompressionBackup;

                        // The project file named in the event args is deleted after every run,
                        // whether it succeeded, failed or was aborted. A failed delete is logged
                        // and the cleanup below still runs.
                        try {
                            File.Delete(_options.ProjectFile);
                        } catch (Exception deleteEx) {
                            LoggingHelper.LogExceptionDetails(deleteEx, _parent.Logger);
                        }

                        // Marked stopped before the cleanup below, so an Abort arriving now skips
                        // the native abort call.
                        _threadJobState = LlJobState.Stopped;
                        ReleasePreviewControl(false);

                        if (!_parent.ForceSingleThread) {
                            _parent.DisposeCoreFromThreadId(Thread.CurrentThread.ManagedThreadId);
                        }
                        else {
                            _parent.DisposeCoreFromThreadId(this.SingleThreadId);
                            // Frees the single-thread id so a later print on this worker draws a
                            // new one.
                            ReleaseSingleThreadId();
                        }

                        // Send signal to host thread to close and notify print process ended
                        NativeMethods.SetEvent(_options.EventHandle);
                        // Set again here in case DefinePrintOptions never fired, for example after
                        // an early exception, so that Abort is not left waiting.
                        _waitForPrintStarted.Set();
                        _waitForPrintFinished.Set();
                    }
                }
            } finally {
                // Runs even if the lock or any step above throws, so a debug sink registered for
                // this thread is always removed.
                ReleaseDebugSinkForWorkerThread();
            }
        }

        void parent_DefinePrintOptions(object sender, EventArgs e) {
            // Prepare call paramaters for print in worker thread
            if (_options.PageCount != 0 && !_doExport) {
                _parent.Core.LlPrintSetOption(LlPrintOption.LastPage, _options.PageCount);
            }
            // Signals Abort that the job handle now belongs to a running print job.
            _waitForPrintStarted.Set();
        }

        #region IDisposable Members

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~ListLabelPrintWorker() {
            Dispose(false);
        }

        /// <summary>
        /// Only the disposing path touches the handles. The finalizer path just marks the object as
        /// disposed.
        /// </summary>
        protected virtual void Dispose(bool disposing) {
            if (!this.disposed) {
                if (disposing) {
                    if (_threadStarted != null) {
                        _threadStarted.Close();
                        _threadStarted = null;
                    }

                    // Setting both events first wakes any thread blocked in WaitForPrintFinished
                    // or Abort. Only then can the lock be taken and the handles closed.
                    _waitForPrintFinished.Set();
                    _waitForPrintStarted.Set();

                    lock (_waitHandleDisposeProtectionLock) {
                        _waitForPrintFinished.Close();
                        _waitForPrintFinished = null;
                        _waitForPrintStarted.Close();
                        _waitForPrintStarted = null;
                    }
                }
            }
            this.disposed = true;
        }

        #endregion
        private EventWaitHandle _threadStarted;
        DesignerPrintJobOptions _options;
        bool _doExport;
        LlJobState _threadJobState;
        /// <summary>
        /// Native job handle of the cloned core, taken when Print starts and used by Abort from
        /// another thread.
        /// </summary>
        int jobHandle;
        enum LlJobState
        {
            Stopped = 0,
            Running = 2,
        };

        #region IDisposable Members
        private bool disposed;
        #endregion
    }
}
