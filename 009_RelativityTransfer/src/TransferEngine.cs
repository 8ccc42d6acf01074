/*
 * Runs transfer paths on a background task, feeding them from a blocking queue into a parallel
 * loop that executes each path through the injected command. Callers Start the engine, which
 * blocks until the worker is ready or the wait ends, then Add paths, then Stop it, which closes
 * the queue and waits for the worker to finish. Each path's outcome is saved through the job
 * service and folded into its shared statistics. The final status comes from the job service, or
 * from the exception that ended the loop. Two auto-reset events and two one-shot flags coordinate
 * Start and Stop with the worker, and Clear resets them between runs.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.Job;
using Relativity.Transfer.Resources;
using OperationCanceledException = System.OperationCanceledException;

namespace Relativity.Transfer
{
    using Relativity.Transfer.Paths;

    /// <summary>
    /// Represents a transfer engine used to track, schedule, and execute transfer paths.
    /// </summary>
    public class TransferEngine : IDisposable
    {
        private readonly ClientConfiguration configuration;
        private readonly ITransferPathCommand command;
        private readonly ITransferRequest request;
        private readonly ITransferLog log;
        private readonly ITransferJobService jobService;
        /// <summary>
        /// Set by the worker after it builds its partitioner and again in its finally block; Start
        /// waits on it.
        /// </summary>
        private readonly AutoResetEvent startJobWaitHandle = new AutoResetEvent(false);
        /// <summary>
        /// Set only in the worker's finally block, so Stop's wait ends when the worker has
        /// terminated, the token is canceled or the timeout passes.
        /// </summary>
        private readonly AutoResetEvent stopJobWaitHandle = new AutoResetEvent(false);
        /// <summary>
        /// Static, so every engine instance in the process locks on this same object for its
        /// property reads and writes.
        /// </summary>
        private static readonly object SyncRoot = new object();

        /// <summary>
        /// Created lazily by the BlockingCollection property and replaced with null by
        /// DisposeBlockingCollection, so each run gets a fresh, unbounded queue.
        /// </summary>
        private BlockingCollection<TransferPath> blockingCollection;
        private bool isRunning;
        private TransferStatus status;
        private bool disposed;
        private string errorMessage;
        /// <summary>
        /// One-shot flags: once a wait has happened, later waits return at once until Clear sets
        /// them back to false.
        /// </summary>
        private bool startJobStatus;
        private bool stopJobStatus;
        private readonly IPathStatusChecker pathStatusChecker;

        /// <summary>
        /// Initializes a new instance of the <see cref="TransferEngine"/> class.
        /// </summary>
        /// <param name="request">The transfer request.</param>
        /// <param name="log">The transfer log.</param>
        /// <param name="configuration">The transfer engine configuration.</param>
        /// <param name="command">The transfer command.</param>
        /// <param name="service">The transfer job service.</param>
        public TransferEngine(ITransferRequest request, ITransferLog log, ClientConfiguration configuration, ITransferPathCommand command, ITransferJobService service)
        {
            if (request == null)
                throw new ArgumentNullException("request");
            if (log == null)
                throw new ArgumentNullException("log");
            if (configuration == null)
                throw new ArgumentNullException("configuration");
            if (command == null)
                throw new ArgumentNullException("command");
            if (service == null)
                throw new ArgumentNullException("service");

            this.request = request;
            this.log = log;
            this.configuration = configuration;
            this.command = command;
            this.jobService = service;
            this.disposed = false;
            this.IsRunning = false;
            this.ErrorMessage = null;
            // Decides from a path's final status whether UpdateJobTransferPath bumps that path's
            // RetryCount.
            this.pathStatusChecker = new RetryablePathStatusChecker(configuration);
        }

        #region Properties

        private BlockingCollection<TransferPath> BlockingCollection
        {
            // Any access after DisposeBlockingCollection has nulled the field builds a new empty
            // collection, so callers never see null here.
            get { return this.blockingCollection ?? (this.blockingCollection = new BlockingCollection<TransferPath>()); }
            set { this.blockingCollection = value; }
        }

        /// <summary>
        /// Gets the number of transfer paths in the engine.
        /// </summary>
        public int Count
        {
            get
            {
                lock (TransferEngine.SyncRoot)
                {
                    return this.BlockingCollection.Count;
                }
            }
        }

        /// <summary>
        /// Gets the error message of the transfer engine if there was an error while running, otherwise null.
        /// </summary>
        public string ErrorMessage
        {
            get
            {
                lock (TransferEngine.SyncRoot)
                {
                    return this.errorMessage;
                }
            }
            private set
            {
                lock (TransferEngine.SyncRoot)
                {
                    this.errorMessage = value;
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether the transfer engine is running.
        /// </summary>
        public bool IsRunning
        {
            get
            {
                lock (TransferEngine.SyncRoot)
                {
                    return this.isRunning;
                }
            }
            private set
            {
                lock (TransferEngine.SyncRoot)
                {
                    this.isRunning = value;
                }
            }
        }

        /// <summary>
        /// Gets a list of transfer path issues reported while running if any; otherwise empty.
        /// </summary>
        public IReadOnlyCollection<ITransferIssue> Issues
        {
            // Passed straight through from the command, so the list reflects whatever the command
            // recorded during Execute.
            get { return this.command.Issues; }
        }

        /// <summary>
        /// Gets the transfer engine status.
        /// </summary>
        public TransferStatus Status
        {
            get
            {
                lock (TransferEngine.SyncRoot)
                {
                    return this.status;
                }
            }
            private set
            {
                lock (TransferEngine.SyncRoot)
                {
                    this.status = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the start wait handle has already been waited on.
        /// </summary>
        private bool StartJobStatus
        {
            get
            {
                lock (TransferEngine.SyncRoot)
                {
                    return this.startJobStatus;
                }
            }
            set
            {
                lock (TransferEngine.SyncRoot)
                {
                    this.startJobStatus = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the stop wait handle has already been waited on.
        /// </summary>
        private bool StopJobStatus
        {
            get
            {
                lock (TransferEngine.SyncRoot)
                {
                    return this.stopJobStatus;
                }
            }
            set
            {
                lock (TransferEngine.SyncRoot)
                {
                    this.stopJobStatus = value;
                }
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Adds a transfer path to the engine.
        /// </summary>
        /// <param name="path">The transfer path.</param>
        /// <param name="token">The cancellation token.</param>
        public void Add(TransferPath path, CancellationToken token)
        {
            if (path == null)
            {
                throw new ArgumentNullException("path");
            }
            if (string.IsNullOrEmpty(path.SourcePath))
            {
                throw new ArgumentException(CoreStrings.SourcePathArgumentExceptionMessage, "path");
            }
            if (string.IsNullOrEmpty(path.TargetPath))
            {
                throw new ArgumentException(CoreStrings.TargetPathArgumentExceptionMessage, "path");
            }

            // Throws OperationCanceledException if the token is canceled, and
            // InvalidOperationException once Stop has called CompleteAdding; the statistics
            // counter only advances after a successful add.
            this.BlockingCollection.Add(path, token);
            this.jobService.Statistics.TotalRequestFiles++;
        }

        /// <summary>
        /// Clears the transfer engine paths, and resets the transfer status.
        /// </summary>
        public void Clear()
        {
            // On a first attempt the queue and all statistics are discarded. On a retry
            // (RetryAttempt above zero) both are kept, so totals accumulate across attempts.
            if (this.jobService.Statistics.RetryAttempt == 0)
            {
                this.DisposeBlockingCollection();
                this.jobService.Statistics.Clear();
            }

            // These fields are reset on every attempt, so a retry starts with no end time, no
            // fatal count and no error message from the previous run.
            this.jobService.Statistics.EndTime = null;
            this.jobService.Statistics.TotalFatalErrors = 0;
            this.ErrorMessage = null;
            this.IsRunning = false;
            this.Status = TransferStatus.NotStarted;

            // Resetting the events and flags stops a signal left over from the last run from
            // releasing the next WaitStartJob or WaitStopJob early.
            this.startJobWaitHandle.Reset();
            this.stopJobWaitHandle.Reset();
            this.StartJobStatus = false;
            this.StopJobStatus = false;
        }

        /// <summary>
        /// Starts the transfer engine.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <param name="timeout">The time to wait.</param>
        public void Start(CancellationToken token, TimeSpan timeout)
        {
            // IsRunning only becomes true inside the background task, so this guard rejects a
            // second Start only once the worker has begun.
            if (this.IsRunning)
            {
                throw new InvalidOperationException(CoreStrings.TransferFileEngineAlreadyStartedExceptionMessage);
            }

            // Start always begins with an empty queue: any paths added before this call are
            // dropped, so paths must be added after Start returns.
            this.DisposeBlockingCollection();
            this.IsRunning = false;

            // The task is not awaited. Start's only link to it is the start event; exceptions are
            // caught inside, apart from fatal ones rethrown below.
            Task.Run(
                () =>
                {
                    try
                    {
                        this.IsRunning = true;
                        this.jobService.Statistics.StartTime = DateTime.Now;
                        this.log.LogTransferInformation(this.request, "Transfer Engine - the engine has started.");

                        DateTime? jobCompleteTimestamp = null;
                        // PreExecute runs only on the first attempt; retries go straight to the
                        // loop.
                        if (this.jobService.Statistics.RetryAttempt == 0)
                        {
                            this.command.PreExecute(token);
                        }

                        // The partitioner wraps the live collection, so paths added after this
                        // point can still reach the loop. Stop's CompleteAdding call is made on
                        // this same collection.
                        BlockingCollectionPartitioner<TransferPath> partitioner = new BlockingCollectionPartitioner<TransferPath>(this.BlockingCollection, token);
                        // Signalled before the loop starts so the caller blocked in Start is
                        // released as soon as the worker can take paths.
                        this.SignalStartJob();
                        // The token in ParallelOptions makes ForEach throw
                        // OperationCanceledException on cancellation, which the outer catch maps
                        // to Canceled. Exceptions thrown by the body arrive bundled in an
                        // AggregateException.
                        ParallelLoopResult loopResults = Parallel.ForEach(partitioner, new ParallelOptions { CancellationToken = token, MaxDegreeOfParallelism = this.configuration.MaxJobParallelism }, (path, state) =>
                        {
                            // The ForEach loop could still execute some iterations after a cancellation request.
                            if (state.ShouldExitCurrentIteration)
                            {
                                return;
                            }

                            // Stop prevents new iterations, but this iteration still goes on to
                            // execute its path.
                            if (token.IsCancellationRequested)
                            {
                                state.Stop();
                            }

                            TransferPathResult result = new TransferPathResult
                            {
                                Path = path,
                                Status = TransferPathStatus.Started,
                                StartTime = DateTime.Now
                            };

                            // A record already saved for this path, for example by an earlier
                            // attempt, is reused so its RetryCount carries over. Otherwise a new
                            // Started record is saved first.
                            JobTransferPath jobTransferPath = this.jobService.GetJobTransferPath(result.Path);
                            if (jobTransferPath == null)
                            {
                                jobTransferPath = new JobTransferPath() { Path = path, Status = TransferPathStatus.Started };
                                this.jobService.Save(jobTransferPath);
                            }

                            try
                            {
                                result = this.command.Execute(path, token);
                                this.UpdateJobTransferPath(jobTransferPath, result);
                                // Written by parallel iterations without locking, so it ends up
                                // holding the end time of whichever iteration wrote last.
                                jobCompleteTimestamp = result.EndTime;
                            }
                            catch (OperationCanceledException)
                            {
                                // The path is saved as Canceled before rethrowing, so the loop and
                                // then the outer handler see the cancellation.
                                result.Status = TransferPathStatus.Canceled;
                                result.EndTime = DateTime.Now;
                                this.UpdateJobTransferPath(jobTransferPath, result);
                                throw;
                            }
                            catch (AggregateException e)
                            {
                                result.Status = TransferPathStatus.Failed;
                                result.EndTime = DateTime.Now;
                                this.UpdateJobTransferPath(jobTransferPath, result);
                                this.log.LogTransferError(e, this.request, "Failed to transfer the '{SourcePath}' file.", path.SourcePath, LogRedaction.OnPositions(new int[1]));
                                // Flattening here keeps nested aggregates from the command to a
                                // single level inside the loop's own AggregateException.
                                throw e.Flatten();
                            }
                            catch (TransferException e)
                            {
                                jobCompleteTimestamp = DateTime.Now;
                                // A fatal TransferException marks the path Fatal rather than
                                // Failed, and the rethrow is what lets the outer handler set the
                                // engine to Fatal.
                                result.Status = e.Fatal ? TransferPathStatus.Fatal : TransferPathStatus.Failed;
                                result.EndTime = jobCompleteTimestamp;
                                this.UpdateJobTransferPath(jobTransferPath, result);
                                this.log.LogTransferError(e, this.request, "Failed to transfer the '{SourcePath}' file.", path.SourcePath, LogRedaction.OnPositions(new int[1]));
                                throw;
                            }
                            catch (System.Exception e)
                            {
                                jobCompleteTimestamp = DateTime.Now;
                                result.Status = TransferPathStatus.Failed;
                                result.EndTime = jobCompleteTimestamp;
                                this.UpdateJobTransferPath(jobTransferPath, result);
                                this.log.LogTransferError(e, this.request, "Failed to transfer the '{SourcePath}' file.", path.SourcePath, LogRedaction.OnPositions(new int[1]));
                                throw;
                            }
                        });

                        this.log.LogTransferInformation(this.request, "Transfer Engine - ParallelResult - IsCompleted={IsCompleted}.", loopResults.IsCompleted);
                        // No path completed, for example an empty queue, so the loop's end time
                        // stands in as the job end time.
                        if (!jobCompleteTimestamp.HasValue)
                        {
                            jobCompleteTimestamp = DateTime.Now;
                        }

                        this.jobService.Statistics.EndTime = jobCompleteTimestamp;
                        // PostExecute runs only when the loop finished without throwing. The final
                        // status is then whatever the job service computes from the saved results.
                        this.command.PostExecute(token);
                        this.SetStatus();
                        this.log.LogTransferInformation(this.request, "Transfer Engine - Successfully executed all commands.");
                    }
                    catch (OperationCanceledException)
                    {
                        this.jobService.Statistics.EndTime = DateTime.Now;
                        this.Status = TransferStatus.Canceled;
                        this.log.LogTransferInformation(this.request, "The job has been canceled.");
                    }
                    catch (AggregateException e)
                    {
                        this.jobService.Statistics.EndTime = DateTime.Now;
                        AggregateException flatten = e.Flatten();
                        // Only the first inner exception is checked, and only an exact
                        // TransferException counts. For example, one path throws
                        // TransferException(fatal: true), ForEach wraps it, and after flattening
                        // its Fatal flag sets the engine to Fatal. A subclass of TransferException
                        // would give Failed instead.
                        if (flatten.InnerException != null && flatten.InnerException.GetType() == typeof(TransferException))
                        {
                            TransferException transferException = (TransferException)flatten.InnerException;
                            this.Status = transferException.Fatal ? TransferStatus.Fatal : TransferStatus.Failed;
                        }
                        else
                        {
                            this.Status = TransferStatus.Failed;
                        }

                        this.jobService.Statistics.JobError = true;
                        // The same message goes to the engine and to the job statistics. It is the
                        // first inner exception's message when there is one, otherwise the
                        // aggregate's own.
                        this.ErrorMessage = this.jobService.Statistics.JobErrorMessage = flatten.InnerException != null ? flatten.InnerException.Message : flatten.Message;
                        this.log.LogTransferError(e, this.request, "Transfer Engine - Failed to execute all commands.");
                    }
                    catch (TransferException e)
                    {
                        this.jobService.Statistics.EndTime = DateTime.Now;
                        this.Status = e.Fatal ? TransferStatus.Fatal : TransferStatus.Failed;
                        this.jobService.Statistics.JobError = true;
                        this.ErrorMessage = this.jobService.Statistics.JobErrorMessage = e.Message;
                        this.log.LogTransferError(e, this.request, "Transfer Engine - Failed to execute all commands.");
                    }
                    catch (System.Exception e)
                    {
                        this.jobService.Statistics.EndTime = DateTime.Now;
                        this.Status = TransferStatus.Failed;
                        this.jobService.Statistics.JobError = true;
                        this.ErrorMessage = this.jobService.Statistics.JobErrorMessage = e.Message;
                        this.log.LogTransferError(e, this.request, "Transfer Engine - Failed to execute all commands.");
                        // A fatal exception is recorded, then rethrown out of the task after the
                        // finally block runs, so the task ends faulted.
                        if (ExceptionHelper.IsFatalException(e))
                        {
                            throw;
                        }
                    }
                    finally
                    {
                        // Runs on every outcome, so a waiter in Start (for example, when
                        // PreExecute throws before the first signal) or in Stop is always
                        // released.
                        this.IsRunning = false;
                        this.log.LogTransferInformation(this.request, "Transfer Engine - The engine has terminated.");
                        this.SignalStartJob();
                        this.SignalStopJob();
                        this.SignalStopJob();
                    }
                });

            this.WaitStartJob(token, timeout);
        }

        /// <summary>
        /// Stops the transfer engine; however, it does not cancel any transfer paths already being executed.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <param name="timeout">The time to wait.</param>
        public void Stop(CancellationToken token, TimeSpan timeout)
        {
            try
            {
                // After this, Add throws InvalidOperationException, and the worker can finish once
                // the queue is drained.
                this.BlockingCollection.CompleteAdding();
                this.WaitStopJob(token, timeout);
            }
            finally
            {
                // IsRunning is forced false even if the wait timed out while the worker was still
                // busy.
                this.IsRunning = false;
                if (token.IsCancellationRequested)
                {
                    // A canceled token marks the engine Canceled, overriding whatever status the
                    // worker may have set.
                    this.Status = TransferStatus.Canceled;
                }
            }
        }

        /// <summary>
        /// Releases all resources used by this <see cref="TransferEngine"/>.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void DisposeBlockingCollection()
        {
            lock (TransferEngine.SyncRoot)
            {
                // Reading the property creates a collection if none exists, so this never disposes
                // null. Nulling the field afterwards makes the next access build a fresh
                // collection.
                this.BlockingCollection.Dispose();
                this.BlockingCollection = null;
            }
        }

        private void Dispose(bool disposing)
        {
            // Repeated Dispose calls do nothing after the first.
            if (this.disposed)
            {
                return;
            }

            if (disposing)
            {
                // The wait handles are disposed here, which is why SignalStartJob and
                // SignalStopJob check the disposed flag before calling Set.
                DisposeBlockingCollection();
                this.startJobWaitHandle.Dispose();
                this.stopJobWaitHandle.Dispose();
            }

            this.disposed = true;
        }

        /// <summary>
        /// Calculates the final status of the transfer engine.
        /// </summary>
        private void SetStatus()
        {
            this.Status = this.jobService.CalculateTransferStatus();
        }

        /// <summary>
        /// Updates the backing store with the latest state of the transfer path.
        /// </summary>
        /// <param name="jobTransferPath">The job transfer path object to update.</param>
        /// <param name="result">The transfer path result object.</param>
        private void UpdateJobTransferPath(JobTransferPath jobTransferPath, TransferPathResult result)
        {
            jobTransferPath.BytesTransferred = result.BytesTransferred;
            jobTransferPath.Checksum = result.Checksum;
            jobTransferPath.EndTime = result.EndTime;
            jobTransferPath.StartTime = result.StartTime;
            jobTransferPath.Status = result.Status;

            TransferStatisticsCalculator calculator = new TransferStatisticsCalculator();
            // Statistics are updated for every outcome, including Canceled and Failed, before the
            // record is saved.
            calculator.Update(this.jobService.Statistics, result.Status);

            // The retry count grows only when the checker treats this status as retryable; the
            // count is saved with the other fields below.
            if (this.pathStatusChecker.IsRetrayable(result.Status))
            {
                jobTransferPath.RetryCount++;
            }

            this.jobService.Save(jobTransferPath);
        }

        /// <summary>
        /// Sets the start wait handle to either release waiting threads, or to allow a wait function to return immediately.
        /// </summary>
        private void SignalStartJob()
        {
            lock (TransferEngine.SyncRoot)
            {
                // Skipping Set after disposal keeps a late signal from the worker from hitting a
                // disposed event.
                if (!this.disposed)
                {
                    this.startJobWaitHandle.Set();
                    this.log.LogTransferInformation(this.request, "Set the transfer engine start wait handle.");
                }
            }
        }

        /// <summary>
        /// Sets the stop wait handle to either release waiting threads, or to allow a wait function to return immediately.
        /// </summary>
        private void SignalStopJob()
        {
            lock (TransferEngine.SyncRoot)
            {
                if (!this.disposed)
                {
                    this.stopJobWaitHandle.Set();
                    this.log.LogTransferInformation(this.request, "Set the transfer engine stop wait handle.");
                }
            }
        }

        /// <summary>
        /// Blocks the calling thread until a signal is sent or abort is requested.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <param name="timeout">The time to wait.</param>
        private void WaitStartJob(CancellationToken token, TimeSpan timeout)
        {
            // A second call after a completed wait returns at once, until Clear resets the flag.
            if (this.StartJobStatus)
            {
                return;
            }

            this.log.LogTransferInformation(this.request, "Waiting for the transfer engine start job wait handle.");
            // The result is ignored, so Start also returns on cancellation or timeout even though
            // the worker may not be running yet.
            WaitHandle.WaitAny(new[] { token.WaitHandle, this.startJobWaitHandle }, timeout);
            // Set even after a timeout, so a later call never waits again for this run.
            this.StartJobStatus = true;
            this.log.LogTransferInformation(this.request, "Received the transfer engine start job wait handle.");
        }

        /// <summary>
        /// Blocks the calling thread until a signal is sent or abort is requested.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <param name="timeout">The time to wait.</param>
        private void WaitStopJob(CancellationToken token, TimeSpan timeout)
        {
            if (this.StopJobStatus)
            {
                return;
            }

            this.log.LogTransferInformation(this.request, "Waiting for the transfer engine stop job wait handle.");
            // As with the start wait, a timeout or cancellation ends the wait without the worker
            // having terminated.
            WaitHandle.WaitAny(new[] { token.WaitHandle, this.stopJobWaitHandle }, timeout);
            this.StopJobStatus = true;
            this.log.LogTransferInformation(this.request, "Received the transfer engine stop job wait handle.");
        }

        #endregion Methods
    }
}
