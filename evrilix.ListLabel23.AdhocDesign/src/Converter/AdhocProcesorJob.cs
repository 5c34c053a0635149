/*
 * Defines the units of work run by AdhocDesignJobProcessor's loop: each job has a manual-reset
 * wait handle the loop sets when done, an Error slot the loop fills on failure, and an Execute
 * step receiving the shared ListLabel instance. Exporting jobs add a timeout and collect
 * expression errors.
 */
#pragma warning disable SA1649 // File name should match first type name

namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using System;
    using System.Collections.Generic;
    using System.Threading;

    internal abstract class AdhocProcessorJob : IDisposable
    {
        private bool disposedValue;

        public AdhocProcessorJob()
        {
            // Starts unsignalled; the processor sets it once so the queuing caller can continue.
            WaitHandle = new ManualResetEvent(false);
        }

        public ManualResetEvent WaitHandle { get; }

        public Exception Error { get; internal set; }

        /// <summary>
        /// Default is a no-op, so CancelCurrentJob has no effect on jobs that do not override it.
        /// </summary>
        public virtual void TryCancel()
        {
        }

        public abstract void Execute(ListLabel ll);

        /// <inheritdoc/>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposedValue)
            {
                if (disposing)
                {
                    this.WaitHandle.Dispose();
                }

                this.disposedValue = true;
            }
        }

        /// <inheritdoc/>
        public void Dispose()
        {
            this.Dispose(true);
        }
    }

    internal abstract class ExportingJobBase : AdhocProcessorJob
    {
        protected ExportingJobBase()
        {
        }

        public string OutputFile { get; protected set; }

        /// <summary>
        /// Zero means no deadline; otherwise the processor aborts the job after this span.
        /// </summary>
        public TimeSpan Timeout { get; set; }

        public IReadOnlyCollection<string> ExpressionErrors => _expressionErrors.AsReadOnly();

        /// <summary>
        /// Keeps each error text once: the same text raised twice is stored a single time, in
        /// first-seen order.
        /// </summary>
        protected void ListLabel_ExpressionError(object sender, ExpressionErrorEventArgs e)
        {
            if (!_expressionErrors.Contains(e.ErrorText))
            {
                _expressionErrors.Add(e.ErrorText);
            }
        }

        private readonly List<string> _expressionErrors = new List<string>();
    }

    internal class ConvertToLlProjectJob : ExportingJobBase
    {
        private readonly ObjectModel.AdhocProject _project;
        private readonly ProjectConverterContext _context;

        public AdhocConverterResult ConverterResult { get; private set; }

        public ConvertToLlProjectJob(ObjectModel.AdhocProject project, string outputFile, ProjectConverterContext context)
        {
            _project = project;
            _context = context;
            OutputFile = outputFile;
            // Copied at construction, so later changes to the context do not affect this job.
            Timeout = context.Timeout;
        }

        public override void Execute(ListLabel ll)
        {
            // Attached only for this run and removed in finally because the ListLabel instance is
            // shared; otherwise later jobs' errors would land here.
            ll.ExpressionError += ListLabel_ExpressionError;
            try
            {
                var converter = new AdhocProjectConverter(_context);
                ConverterResult = converter.ConvertToLlProject(_project, ll, OutputFile);
            }
            finally
            {
                ll.ExpressionError -= ListLabel_ExpressionError;
            }
        }
    }
}
