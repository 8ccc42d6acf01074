using System;
using System.Threading;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
    /// <summary>
    /// Represents a standard transfer job used for taking in paths and transferring them using a transfer engine with the option to commit at the end if necessary.
    /// </summary>
    public class TransferEngineJob : TransferJobBase
    {
        /// <summary>
        /// Supplied by the caller and passed to each new engine; the job does not check it for
        /// null, but the engine constructor throws when it is.
        /// </summary>
        private readonly ITransferPathCommand command;
        private readonly IRemotePathResolver remoteSourcePathResolver;
        private readonly IRemotePathResolver remoteTargetPathResolver;
        
        private TransferEngine engine;
        private TransferResult transferResult;

        /// <summary>
        /// Initializes a new instance of the <see cref="TransferEngineJob"/> class.
        /// </summary>
        /// <param name="log">The transfer log.</param>
        /// <param name="request">The transfer request.</param>
        /// <param name="service">The transfer job service.</param>
        /// <param name="configuration">The transfer configuration.</param>
        /// <param name="serviceFactory">The service factory used to construct new service clients.</param>
        /// <param name="command">The transfer command used to execute transfer paths.</param>
        public TransferEngineJob(ITransferLog log, ITransferRequest request, ITransferJobService service, ClientConfiguration configuration, IRelativityServiceFactory serviceFactory, ITransferPathCommand command)
            : this(log, request, service, configuration, serviceFactory, command, null, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TransferEngineJob"/> class.
        /// </summary>
        /// <param name="log">The transfer log.</param>
        /// <param name="request">The transfer request.</param>
        /// <param name="service">The transfer job service.</param>
        /// <param name="configuration">The transfer configuration.</param>
        /// <param name="serviceFactory">The service factory used to construct new service clients.</param>
        /// <param name="command">The transfer command used to execute transfer paths.</param>
        /// <param name="remoteSourcePathResolver">A remote path resolver implementation used to resolve remote source paths provided from another system into local paths.</param>
        /// <param name="remoteTargetPathResolver">A remote path resolver implementation used to resolve remote target paths provided from another system into local paths.</param>
        public TransferEngineJob(ITransferLog log, ITransferRequest request, ITransferJobService service, ClientConfiguration configuration, IRelativityServiceFactory serviceFactory, ITransferPathCommand command, IRemotePathResolver remoteSourcePathResolver, IRemotePathResolver remoteTargetPathResolver)
            : base(log, request, service, configuration, serviceFactory)
        {
            this.command = command;
            this.remoteSourcePathResolver = remoteSourcePathResolver;
            this.remoteTargetPathResolver = remoteTargetPathResolver;
        }

        #region TransferJobBase Overrides

        /// <inheritdoc />
        protected override void OnChangeDataRate(int minRateMbps, int targetRateMbps, CancellationToken token)
        {
            // Changing the data rate is not supported for this job type and always throws.
            throw new NotSupportedException(CoreStrings.ChangeTransferRateNotSupported);
        }

        /// <inheritdoc />
        protected override IRemotePathResolver OnCreatePathResolver(bool source)
        {
            // Either resolver may be null when the shorter constructor is used.
            return source ? this.remoteSourcePathResolver : this.remoteTargetPathResolver;
        }
        
        /// <inheritdoc />
        protected override void OnPathAdded(TransferPath path, CancellationToken token)
        {
            if (path == null)
            {
                throw new ArgumentNullException("path");
            }

            // Paths are accepted only while the engine is running and the job has no recorded
            // error; otherwise a TransferException is thrown.
            this.ValidateJob();
            this.engine.Add(path, token);
        }

        /// <inheritdoc />
        protected override void OnJobRetry(TimeSpan timeout, CancellationToken token)
        {
            // On a retry the current run is stopped and a new run started on the same engine;
            // Clear keeps the queue and statistics because RetryAttempt is non-zero.
            this.StopEngine(token, timeout);
            this.StartEngine(token, timeout);
            this.ValidateJob();

            // Paths are re-added only after the engine is running again, because Start replaces
            // the queue with an empty one.
            this.RetryAddPaths(token);
        }

        /// <inheritdoc />
        protected override void OnJobStarted(TimeSpan timeout, CancellationToken token)
        {
            // Each start builds a new engine, so state from an earlier job run is discarded.
            if (this.engine != null)
            {
                this.engine.Dispose();
            }

            this.engine = new TransferEngine(this.Request, this.Log, this.Configuration, this.command, this.JobService);
            this.StartEngine(token, timeout);

            // The result object is created after the engine starts; if StartEngine throws, the
            // previous result, or null, is left in place.
            this.transferResult = new TransferResult 
            { 
                Configuration = this.Configuration, 
                Request = this.Request 
            };
        }

        /// <inheritdoc />
        protected override ITransferResult OnWaitJobCompletion(TimeSpan timeout, CancellationToken token)
        {
            try
            {
                // A failed or stopped engine makes this throw a TransferException, which the
                // handler below turns into a Failed or Fatal result.
                this.ValidateJob();
                if (!token.IsCancellationRequested)
                {
                    this.StopEngine(token, timeout);
                    if (!token.IsCancellationRequested)
                    {
                        // After stopping, the engine is not necessarily in a terminated state and another thread could have requested
                        // a cancel while the engine was in the process of stopping; thus, we avoid accessing the engine after a
                        // successful stop when a cancellation request has been issued.
                        SetTransferResult(this.transferResult, engine.Issues, token);
                    }
                    else
                    {
                        // At this point, a cancel request was issued while we were waiting for the engine to stop, and
                        // we need to override what the engine set as finished since we are ultimately canceling the job.
                        this.transferResult.Status = TransferStatus.Canceled;
                    }
                }
                else
                {
                    // When a cancellation was requested before the engine was stopped, the status is set to Canceled.
                    this.transferResult.Status = TransferStatus.Canceled;
                }

                return this.transferResult;
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (TransferException e)
            {
                // The engine is stopped before the result is returned so no paths keep running
                // after the job reports a failure.
                this.StopEngine(token, timeout);
                this.transferResult.Status = e.Fatal ? TransferStatus.Fatal : TransferStatus.Failed;
                return this.transferResult;
            }
            catch (Exception e)
            {
                this.StopEngine(token, timeout);
                this.transferResult.Status = TransferStatus.Failed;
                // Non-fatal errors become a Failed result; fatal ones propagate after the engine
                // has been stopped.
                if (ExceptionHelper.IsFatalException(e))
                {
                    throw;
                }

                return this.transferResult;
            }
        }

        /// <inheritdoc />
        protected override void OnJobCanceled(bool isDisposing)
        {
            base.OnJobCanceled(isDisposing);

            // This token should never be canceled because we must allow the engine a 
            // chance to gracefully shutdown, such that it can report an accurate transfer status 
            // and, most importantly, it can generate the correct transfer statistics and log accordingly.  
            // Here, we give the engine 30 seconds at this point to shut down gracefully before giving up 
            // and exiting this method. This should be plenty of time for the engine to shutdown 
            // gracefully since a cancellation request was made to stop all future transfer paths 
            // from executing.
            if (!(this.engine?.IsRunning ?? false))
            {
                return;
            }

            this.StopEngine(CancellationToken.None, TimeSpan.FromSeconds(30));
        }

        /// <inheritdoc />
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing)
            {
                if (this.engine != null)
                {
                    this.engine.Dispose();
                }
            }
        }

        #endregion TransferJobBase Overrides

        #region Engine Actions

        /// <summary>
        /// Clears and starts the engine.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <param name="timeout">The time to wait.</param>
        private void StartEngine(CancellationToken token, TimeSpan timeout)
        {
            // Clear must come before Start, because Start throws if the engine still reports
            // itself as running.
            this.engine.Clear();
            this.engine.Start(token, timeout);
        }

        /// <summary>
        /// Signals the engine to stop executing incoming transfer paths, and waits until the engine has completed.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <param name="timeout">The time to wait.</param>
        private void StopEngine(CancellationToken token, TimeSpan timeout)
        {
            this.engine.Stop(token, timeout);
        }

        /// <summary>
        /// Validates that the engine and the job has not failed.
        /// </summary>
        private void ValidateJob()
        {
            // A job-level error or a Fatal engine status takes priority over the not-running
            // check, so the thrown exception carries the right Fatal flag.
            if (this.JobService.Statistics.JobError || (this.engine != null && this.engine.Status == TransferStatus.Fatal))
            {
                var isFatal = this.engine != null && this.engine.Status == TransferStatus.Fatal;
                throw new TransferException(this.GetEngineErrorMessage(CoreStrings.EngineJobFailedExceptionMessage), isFatal);
            }

            // An engine that exists but has stopped is treated the same as a missing one.
            if (this.engine == null || (this.engine != null && !this.engine.IsRunning))
            {
                throw new TransferException(this.GetEngineErrorMessage(CoreStrings.TransferFileEngineNotInitializedExceptionMessage), false);
            }
        }

        /// <summary>
        /// Gets the engine error message if it exists; otherwise returns the default message.
        /// </summary>
        /// <param name="defaultMessage">The default message to return if the engine is not available.</param>
        /// <returns>The engine error message if it exists; otherwise the default message specified.</returns>
        private string GetEngineErrorMessage(string defaultMessage)
        {
            if (this.engine == null)
            {
                return defaultMessage;
            }

            // The engine message is preferred only when it is non-empty.
            if (string.IsNullOrEmpty(this.engine.ErrorMessage))
            {
                return defaultMessage;
            }

            return this.engine.ErrorMessage;
        }

        #endregion Engine Actions
    }
}
