/*
 * Runs List & Label work on one dedicated background thread that owns a single ListLabel instance,
 * so the instance is created once and reused across jobs. Each public call checks that the
 * processor is not disposed, starts the thread on first use, queues a job into a bounded queue and
 * blocks on the job's wait handle until the loop signals it. The loop executes jobs one at a time
 * and records failures on the job, and the waiting caller rethrows them. Per-job timeouts and user
 * cancellation both end in an abort on the ListLabel core; Dispose cancels the shared token, which
 * stops the loop and releases every queued caller.
 */
namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using System;
    using System.Collections.Concurrent;
    using System.ComponentModel;
    using System.Threading;
    using evrilix.ListLabel23.AdhocDesign.Properties;
    using evrilix.ListLabel23.AdhocDesign.Utils;
    using evrilix.ListLabel23.DataProviders;

    /// <summary>
    /// Generates a complete List &amp; Label project from a <see cref="ObjectModel.AdhocProject"/>.
    /// </summary>
    /// <remarks>
    /// In constrast to an <see cref="AdhocProjectConverter"/> this implementation of <see cref="IAdhocDesignJobProcessor"/>
    /// allows caching and reusing of ListLabel instances and is therefore generally more efficient.
    /// </remarks>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class AdhocDesignJobProcessor : IAdhocDesignJobProcessor, IDisposable
    {
        /// <summary>
        /// Capacity is 10 (set in the constructor); an eleventh Add blocks the calling thread until
        /// the loop takes a job.
        /// </summary>
        private readonly BlockingCollection<AdhocProcessorJob> _adhocJobs;

        /// <summary>
        /// Cancelled only by Dispose; it ends Take in the loop and makes later public calls throw
        /// OperationCanceledException.
        /// </summary>
        private readonly CancellationTokenSource _globalCancelTokenSource;
        private readonly IDataProvider _dataprovider;

        private readonly object _jobLoopStarterLock = new object();

        private readonly AdhocProcessorOptions _options;

        /// <summary>
        /// Created lazily under _jobLoopStarterLock and only assigned while still null, so at most
        /// one loop and one ListLabel instance exist per processor.
        /// </summary>
        private Thread _jobLoopThread;

        /// <summary>
        /// Deadline for the running exporting job, or null when it has no timeout; reset before
        /// every job and read by Ll_NotifyProgress.
        /// </summary>
        private DateTime? _currentExecutionLimit;
        /// <summary>
        /// Set once the deadline abort was issued, both to avoid repeated aborts and to tell a
        /// timeout from a user cancel when LL_User_Aborted_Exception arrives.
        /// </summary>
        private bool _hasReachedTimeout;
        /// <summary>
        /// Job the loop is executing, or null between jobs; read from other threads by
        /// CancelCurrentJob.
        /// </summary>
        private AdhocProcessorJob _currentJob;

        public AdhocDesignJobProcessor(IDataProvider dataProvider, AdhocProcessorOptions options)
        {
            _dataprovider = dataProvider;
            _globalCancelTokenSource = new CancellationTokenSource();
            _adhocJobs = new BlockingCollection<AdhocProcessorJob>(10);
            _options = options;
        }

        private void EnsureJobLoopIsRunning()
        {
            // The lock makes concurrent first calls start exactly one thread.
            lock (_jobLoopStarterLock)
            {
                if (_jobLoopThread == null)
                {
                    _jobLoopThread = new Thread(JobLoop);
                    // Background, so a loop still waiting for jobs does not keep the process
                    // alive.
                    _jobLoopThread.IsBackground = true;
                    _jobLoopThread.Start();
                }
            }
        }

        public void CancelCurrentJob()
        {
            // Does nothing when no job is running; otherwise delegates to the job, whose TryCancel
            // is a no-op unless the job type overrides it, as conversion jobs do not.
            _currentJob?.TryCancel();
        }

        public void CreatePreviewImage(string llProjectFile, LlProject llProjectType, string outputFile, CreatePreviewImageOptions options)
        {
            // Fails fast with OperationCanceledException once disposed, before any job is queued.
            _globalCancelTokenSource.Token.ThrowIfCancellationRequested();
            EnsureJobLoopIsRunning();

            var job = new CreatePreviewImageJob(llProjectFile, llProjectType, outputFile, options);

            _adhocJobs.Add(job);
            // Returns when the loop signals the handle, either after executing the job or while
            // shutting down.
            job.WaitHandle.WaitOne();

            // Collected expression errors take precedence over Error, so a job with both reports
            // only the expression errors.
            if (job.ExpressionErrors.Count > 0)
            {
                throw new AdhocExpressionErrorsException(job.ExpressionErrors);
            }

            if (job.Error != null)
            {
                throw new WrappedException(job.Error);
            }
        }

        /// <summary>
        /// Same enqueue-and-wait sequence as CreatePreviewImage; the converter result is returned
        /// only when neither expression errors nor an Error were recorded.
        /// </summary>
        public AdhocConverterResult ConvertAdhocProject(ObjectModel.AdhocProject project, string outputFile, ProjectConverterContext context)
        {
            _globalCancelTokenSource.Token.ThrowIfCancellationRequested();
            EnsureJobLoopIsRunning();

            var job = new ConvertToLlProjectJob(project, outputFile, context);

            _adhocJobs.Add(job);
            job.WaitHandle.WaitOne();

            if (job.ExpressionErrors.Count > 0)
            {
                throw new AdhocExpressionErrorsException(job.ExpressionErrors);
            }

            if (job.Error != null)
            {
                throw new WrappedException(job.Error);
            }

            return job.ConverterResult;
        }

        /// <summary>
        /// Color scheme jobs collect no expression errors and have no timeout, so only Error is
        /// checked.
        /// </summary>
        public Tuple<string[], string[], string[]> GetColorSchemes()
        {
            _globalCancelTokenSource.Token.ThrowIfCancellationRequested();
            EnsureJobLoopIsRunning();

            var job = new GetColorSchemesJob();

            _adhocJobs.Add(job);
            job.WaitHandle.WaitOne();

            if (job.Error != null)
            {
                throw new WrappedException(job.Error);
            }

            return job.Result;
        }

        /// <summary>
        /// Owns the ListLabel instance for the processor's lifetime: configures it once, then takes
        /// jobs until the global token is cancelled. The finally block signals and disposes any job
        /// still held or queued, so no caller stays blocked, then disposes the queue.
        /// </summary>
        private void JobLoop()
        {
            // Set the environment language before we create the ListLabel Core instance, as we might
            // need the env language for other resources (i.e. dll's)
            if (_options.Language != null)
            {
                // This culture also decides the ListLabel language below, which is derived from
                // CurrentUICulture.
                Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture = _options.Language;
            }

            var cancelToken = _globalCancelTokenSource.Token;

            try
            {
                ILlLogger logger = _options.Logger;
                // A consequence is that the loop's own exception logging further down is skipped
                // in that case.
                if (logger == LoggingHelper.LlCoreDebugOutputLogger)
                {
                    // Asking the Logger is faster than redirecting the Code to the ListLabel09.dll.
                    // This means that the logger must never be set in LlCoreDebugOutput
                    logger = null;
                }

                using (var ll = new ListLabel(AdhocDesignerLocalization.GetLlLanguageFromCulture(Thread.CurrentThread.CurrentUICulture), logger))
                {
                    ll.LicensingInfo = _options.LicenseInfo;
                    ll.UseTableSchemaForDesignMode = true;
                    ll.DataSource = _dataprovider;
                    // The caller's hook runs after the defaults above, so it can override them.
                    _options.ConfigureListLabel?.Invoke(ll);
                    // Subscribed once for all jobs; the handler enforces per-job deadlines.
                    ll.NotifyProgress += Ll_NotifyProgress;

                    while (true)
                    {
                        // Take blocks while the queue is empty and throws
                        // OperationCanceledException on Dispose, which exits through the outer
                        // catch.
                        _currentJob = _adhocJobs.Take(_globalCancelTokenSource.Token);
                        // If cancellation raced a successful Take, the job is already in
                        // _currentJob, and the outer finally signals and disposes it instead of
                        // running it.
                        cancelToken.ThrowIfCancellationRequested();

                        // Reset for every job so a previous deadline or timeout flag cannot abort
                        // or mislabel this one.
                        _currentExecutionLimit = null;
                        _hasReachedTimeout = false;
                        try
                        {
                            try
                            {
                                // Only exporting jobs can time out, and a zero Timeout means no
                                // limit; a 30 second Timeout sets the limit to the current time
                                // plus 30 seconds.
                                if (_currentJob is ExportingJobBase exportingJob && exportingJob.Timeout != TimeSpan.Zero)
                                {
                                    _currentExecutionLimit = DateTime.Now + exportingJob.Timeout;
                                }

                                _currentJob.Execute(ll);
                            }
                            catch (LL_User_Aborted_Exception)
                            {
                                // Both the deadline abort and TryCancel surface as this exception;
                                // the flag set by Ll_NotifyProgress tells them apart.
                                if (_hasReachedTimeout)
                                {
                                    _currentJob.Error = new AdhocJobCanceledException(Resources.Error_GeneralTimeout);
                                }
                                else
                                {
                                    _currentJob.Error = new AdhocJobCanceledException(Resources.Error_CanceledByUser);
                                }
                            }
                            catch (Exception ex)
                            {
                                logger?.Error(LogCategory.Exception, "Exception in ListLabelSession-JobLoop: " + ex.ToString());
                                // Errors are stored rather than thrown so the loop keeps serving
                                // later jobs; the waiting caller rethrows them wrapped.
                                _currentJob.Error = ex;
                            }
                        }
                        finally
                        {
                            // Signalled in finally so the caller wakes even when the job failed.
                            _currentJob.WaitHandle.Set();
                            _currentJob = null;
                        }
                    }
                }
            }
            catch (OperationCanceledException)
            {
                /* Shutting down, Objects are disposed. */
            }
            finally
            {
                // Reached with a job only when cancellation hit right after Take returned; the
                // caller is released before the job is disposed.
                if (_currentJob != null)
                {
                    _currentJob.WaitHandle.Set();
                    _currentJob.Dispose();
                    _currentJob = null;
                }

                // Drains jobs queued but never run; their callers wake and find no recorded error.
                while (_adhocJobs.TryTake(out var job))
                {
                    job.WaitHandle.Set();
                    job.Dispose();
                }

                _adhocJobs.Dispose();
            }
        }

        /// <summary>
        /// Checks the deadline on each progress notification, so a job that never reports progress
        /// is not timed out here; once aborted, later notifications are ignored.
        /// </summary>
        private void Ll_NotifyProgress(object sender, NotifyProgressEventArgs e)
        {
            if (_hasReachedTimeout)
            {
                return;
            }

            if (_currentExecutionLimit.HasValue && _currentExecutionLimit.Value < DateTime.Now)
            {
                (sender as ListLabel).Core.LlPrintAbort();
                _hasReachedTimeout = true;
            }
        }

        #region IDisposable

        private bool disposedValue = false; // To detect redundant calls

        /// <inheritdoc/>
        protected virtual void Dispose(bool disposing)
        {
            // Only cancels the token; the loop thread itself disposes the queue and pending jobs,
            // so Dispose does not wait for a running job to finish.
            if (!this.disposedValue)
            {
                if (disposing)
                {
                    _globalCancelTokenSource.Cancel();
                }

                this.disposedValue = true;
            }
        }

        /// <inheritdoc/>
        public void Dispose()
        {
            this.Dispose(true);
        }

        #endregion
    }
}
