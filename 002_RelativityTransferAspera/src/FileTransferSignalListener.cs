/*
 * Listens to Aspera transfer SDK callbacks for one request and turns them into job status,
 * per-file progress, issues and statistics. Each fileSessionEvent call first folds the session
 * stats into an AsperaSessionStatistics, then reacts to the session state and to the event kind.
 * Along the way it writes each file's status into the job path repository and publishes through
 * the request context. Callers run Clear before each attempt and block on WaitStartJob and
 * WaitStopJob until the callbacks set the matching handles. They then call ApplyResults, which
 * adds the session counters into the job statistics. All mutable state is guarded by one lock.
 */
namespace Relativity.Transfer.Aspera
{
	using System;
	using System.Collections.Concurrent;
	using System.Threading;
	using global::Aspera.Transfer;

	internal class FileTransferSignalListener : FileTransferListener, IDisposable
	{
		/// <summary>
		/// The lock is static, so it is shared by every listener instance, not only this one.
		/// </summary>
		private static readonly object SyncRoot = new object();

		/// <summary>
		/// Holds the issues recorded during the job. They are kept across retries, drained only
		/// when Clear runs at RetryAttempt 0, and copied into the result by ApplyResults.
		/// </summary>
		private readonly ConcurrentBag<TransferIssue> issues = new ConcurrentBag<TransferIssue>();

		/// <summary>
		/// Set from the SDK callback thread and waited on by the caller. An AutoResetEvent releases
		/// one waiter and then resets itself.
		/// </summary>
		private readonly AutoResetEvent startJobWaitHandle = new AutoResetEvent(false); // WaitHandle
		private readonly AutoResetEvent stopJobWaitHandle = new AutoResetEvent(false); // WaitHandle

		private readonly AsperaClientConfiguration configuration;

		private readonly TransferContext context;

		private readonly TransferStatistics jobStatistics;

		private readonly ITransferLog log;

		private readonly IJobTransferPathRepository repository;

		private readonly AsperaSessionStatistics sessionStatistics = new AsperaSessionStatistics();

		private readonly ITransferRequest request;

		private Guid? serverSideSessionId;

		private TransferStatus transferStatus;

		private bool disposed;

		public FileTransferSignalListener(IJobTransferPathRepository repository, ITransferLog log, AsperaClientConfiguration configuration, ITransferRequest request, TransferStatistics jobStatistics)
		{
			if (repository == null)
			{
				throw new ArgumentNullException(nameof(repository));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			if (request == null)
			{
				throw new ArgumentNullException(nameof(request));
			}

			if (jobStatistics == null)
			{
				throw new ArgumentNullException(nameof(jobStatistics));
			}

			this.repository = repository;
			this.log = log;
			this.configuration = configuration;
			this.request = request;
			this.jobStatistics = jobStatistics;

			this.context = request.Context;
		}

		public Guid? ServerSideJobId
		{
			get
			{
				lock (SyncRoot)
				{
					return this.serverSideSessionId;
				}
			}
		}

		public TransferStatus Status
		{
			get
			{
				lock (SyncRoot)
				{
					return this.transferStatus;
				}
			}

			private set
			{
				lock (SyncRoot)
				{
					this.transferStatus = value;
				}
			}
		}

		/// <summary>
		/// Runs after the session ends. It recomputes the status from the session counters and
		/// copies the job totals, including those of earlier attempts, into the result.
		/// </summary>
		public void ApplyResults(TransferResult result)
		{
			if (result == null)
			{
				throw new ArgumentNullException(nameof(result));
			}

			// This adds into the job statistics object itself, not into a copy, so this session's
			// totals join those of prior retries.
			this.CombineSessionStatistics(this.jobStatistics);

			result.EndTime = this.jobStatistics.EndTime;
			result.RetryCount = this.jobStatistics.RetryAttempt;
			result.StartTime = this.jobStatistics.StartTime;
			result.TotalFailedFiles = this.jobStatistics.TotalFailedFiles;
			result.TotalFatalErrors = this.jobStatistics.TotalFatalErrors;
			result.TotalTransferredBytes = this.jobStatistics.TotalTransferredBytes;
			result.TotalTransferredFiles = this.jobStatistics.TotalTransferredFiles;
			this.SetStatus();
			result.Status = this.Status;

			foreach (var issue in this.issues)
			{
				result.RegisterIssue(issue);
			}
		}

		/// <summary>
		/// Prepares for a new attempt. On the first attempt (RetryAttempt 0) issues and all job
		/// totals are reset. On a retry they are kept, and only the per-attempt error state, end
		/// time and fatal count are cleared.
		/// </summary>
		public void Clear()
		{
			if (this.jobStatistics.RetryAttempt == 0)
			{
				while (this.issues.TryTake(out var _))
				{
				}

				this.jobStatistics.Clear();
			}

			this.jobStatistics.JobError = false;
			this.jobStatistics.JobErrorMessage = null;
			this.jobStatistics.EndTime = null;
			this.jobStatistics.TotalFatalErrors = 0;

			this.sessionStatistics.Clear();
			// Without pre-calculation, the requested file count is the repository size; for
			// example, 120 stored paths give TotalRequestFiles 120. With pre-calculation, Update
			// takes the count from the SDK instead.
			this.sessionStatistics.PreCalcJobEnabled = this.configuration.PreCalculateJobSize;
			if (!this.configuration.PreCalculateJobSize)
			{
				this.sessionStatistics.TotalRequestFiles = this.repository.Count;
			}

			// The status and both wait handles are reset so that a signal left over from the
			// previous attempt does not release the next wait at once.
			this.Status = TransferStatus.None;

			// Set the wait handles to their initial state
			this.startJobWaitHandle.Reset();
			this.stopJobWaitHandle.Reset();
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// SDK callback, run under the shared lock so that counters, status and repository writes
		/// from concurrent callbacks do not interleave. Session counters are updated first, so the
		/// state and event handlers below see this event's totals.
		/// </summary>
		public void fileSessionEvent(TransferEvent evnt, SessionStats sessionStats, FileStats fileStats)
		{
			lock (SyncRoot)
			{
				this.sessionStatistics.Update(evnt, sessionStats);
				// Periodic statistics are only published once pre-calculation has finished.
				if (this.sessionStatistics.PreCalcCompleted)
				{
					this.PublishStatistics();
				}

				this.HandleSessionStats(sessionStats);
				this.HandleTransferEvents(evnt, sessionStats, fileStats);
			}
		}

		public void WaitStartJob(CancellationToken token, TimeSpan timeout)
		{
			this.log.LogInformation2(this.request, "Waiting for the Aspera start job wait handle.");
			// Returns on whichever comes first: cancellation, the start handle being set, or the
			// timeout. It logs "received" in every case.
			WaitHandle.WaitAny(new WaitHandle[] { token.WaitHandle, this.startJobWaitHandle }, timeout);
			this.log.LogInformation2(this.request, "Received the Aspera start job wait handle.");
		}

		/// <summary>
		/// Stop handle counterpart of WaitStartJob. The stop handle is set on the Finished state,
		/// on session or event errors, and on the Stop event.
		/// </summary>
		public void WaitStopJob(CancellationToken token, TimeSpan timeout)
		{
			this.log.LogInformation2(this.request, "Waiting for the Aspera stop job wait handle.");
			WaitHandle.WaitAny(new WaitHandle[] { token.WaitHandle, this.stopJobWaitHandle }, timeout);
			this.log.LogInformation2(this.request, "Received the Aspera stop job wait handle.");
		}

		private static string GetLogErrorDescription(string errorDescription)
		{
			if (string.IsNullOrEmpty(errorDescription))
			{
				return "[Aspera Description Not Available]";
			}

			return errorDescription;
		}

		/// <summary>
		/// Adds the session counts onto the given statistics. The error flag and message are
		/// overwritten, not combined, so they reflect only the current session.
		/// </summary>
		private void CombineSessionStatistics(TransferStatistics value)
		{
			value.TotalTransferredBytes += this.sessionStatistics.TotalTransferredBytes;
			value.TotalTransferredFiles += this.sessionStatistics.TotalTransferredFiles;
			value.TotalRequestBytes += this.sessionStatistics.TotalRequestBytes;
			value.TotalRequestFiles += this.sessionStatistics.TotalRequestFiles;
			value.TotalFailedFiles += this.sessionStatistics.TotalFailedFiles;
			value.TransferTimeSeconds += this.sessionStatistics.TotalTransferTimeSeconds;
			value.TotalFatalErrors += this.sessionStatistics.TotalFatalErrors;
			value.JobError = this.sessionStatistics.SessionError;
			value.JobErrorMessage = this.sessionStatistics.SessionErrorMesage;
		}

		// IDisposable pattern
		private void Dispose(bool disposing)
		{
			if (this.disposed)
			{
				return;
			}

			lock (SyncRoot)
			{
				if (disposing)
				{
					this.startJobWaitHandle.Dispose();
					this.stopJobWaitHandle.Dispose();
				}

				this.disposed = true;
			}
		}

		private void SignalStartJob()
		{
			lock (SyncRoot)
			{
				if (!this.disposed)
				{
					this.startJobWaitHandle.Set();
					this.log.LogInformation2(this.request, "Set the Aspera start wait handle.");
				}
			}
		}

		private void SignalStopJob()
		{
			lock (SyncRoot)
			{
				if (!this.disposed)
				{
					this.stopJobWaitHandle.Set();
					this.log.LogInformation2(this.request, "Set the Aspera stop wait handle.");
				}
			}
		}

		/// <summary>
		/// Reacts to the session state. Error and Finished record the end time, compute the status
		/// and force-publish statistics. Their signals sit in finally blocks, so waiters are
		/// released even if logging or publishing throws.
		/// </summary>
		private void HandleSessionStats(SessionStats stats)
		{
			// http://download.asperasoft.com/download/docs/entsdk/1.0.1/transfer_sdk_java/mechanics.html#transfers_in_java

			if (stats == null)
			{
				return;
			}

			this.SetServerSideJobId(stats.SessionId);
			switch (stats.State)
			{
				case SessionState.Authenticating:
					this.log.LogInformation2(this.request, "Aspera client authenticating to the '{Host}' host.", this.configuration.Host);
					break;
				case SessionState.Connecting:
					this.log.LogInformation2(this.request, "Aspera client connecting to the '{Host}' host.", this.configuration.Host);
					break;
				case SessionState.Error:
					{
						try
						{
							var message = AsperaErrorHelper.GetDisplayErrorMessage(stats);
							var description = GetLogErrorDescription(stats.ErrorDescription);

							this.log.LogError2(this.request, "The Aspera transfer job experienced an error. {SessionStats}, Message: {Message}, Description: {Description}", stats, message, description);
							this.SetStatus();
							this.jobStatistics.EndTime = DateTime.Now;
							this.PublishStatistics(force: true);
							this.PublishSessionTransferIssue(stats);
						}
						finally
						{
							// Both handles are set because an error can arrive before the Start
							// event. Without this, a caller still waiting on start would sit until
							// its timeout.
							this.SignalStartJob();
							this.SignalStopJob();
						}

						break;
					}

				case SessionState.Finished:
					try
					{
						this.SetStatus();
						this.jobStatistics.EndTime = DateTime.Now;
						this.PublishStatistics(force: true);
						this.log.LogInformation2(this.request, "The Aspera transfer job completed - Start time: {StartTime}, End time: {StopUtc}, Elapsed: {Elapsed}", this.jobStatistics.StartTime.ToString(), this.jobStatistics.EndTime.ToString(), this.jobStatistics.EndTime - this.jobStatistics.StartTime);
					}
					finally
					{
						this.SignalStopJob();
					}

					break;
				case SessionState.Running:
					this.jobStatistics.StartTime = DateTime.Now;
					this.log.LogInformation2(this.request, "Started the Aspera transfer job.");
					break;
				case SessionState.Submitted:
					this.log.LogInformation2(this.request, "Submitted the Aspera transfer job.");
					break;
				case SessionState.Validating:
				default:
					break;
			}
		}

		/// <summary>
		/// Reacts to the event kind. File-level events report per-file progress and issues from
		/// fileStats; job errors use sessionStats.
		/// </summary>
		private void HandleTransferEvents(TransferEvent transferEvent, SessionStats sessionStats, FileStats fileStats)
		{
			switch (transferEvent)
			{
				case TransferEvent.Cancelled:
					this.PublishTransferPathProgress(fileStats, TransferPathStatus.Cancelled);
					break;
				case TransferEvent.Destination:
					this.PublishTransferPathProgress(fileStats, TransferPathStatus.Processing);
					break;
				case TransferEvent.File:

					// A zero-byte file may arrive only as a File event. Publishing Processing
					// first gives it a StartTime before its final status sets the EndTime.
					if (fileStats.sizeBytes == 0)
					{
						this.PublishTransferPathProgress(fileStats, TransferPathStatus.Processing);
					}

					var status = this.UpdateJobTransferPath(fileStats);
					this.PublishTransferPathProgress(fileStats, status);
					break;
				// The issue is published before the path update, so its RetryAttempt is the retry
				// count from before this failure is counted.
				case TransferEvent.FileError:
					this.log.LogError2(this.request, "Received the Aspera file error event. errDescription={errDescription}, errCode={errCode}", fileStats.errDescription, fileStats.errCode);

					// Log an issue
					this.PublishFileTransferIssue(fileStats);

					// Check if this is a "non-fatal" error and mark it as such if so.
					status = this.UpdateJobTransferPath(fileStats);
					this.PublishTransferPathProgress(fileStats, status);

					break;
				// Unlike the Error session state, this sets only the stop handle and does not
				// force statistics out.
				case TransferEvent.Error:
					try
					{
						var errMessage = AsperaErrorHelper.GetDisplayErrorMessage(sessionStats);
						var errDescription = GetLogErrorDescription(sessionStats?.ErrorDescription);

						this.log.LogError2(this.request, "The Aspera transfer job experienced an error. {SessionStats}, Message: {Message}, Description: {Description}", sessionStats, errMessage, errDescription);
						this.SetStatus();
						this.jobStatistics.EndTime = DateTime.Now;

						this.PublishSessionTransferIssue(sessionStats);
					}
					finally
					{
						this.SignalStopJob();
					}

					break;
				case TransferEvent.Start:
					try
					{
						this.log.LogInformation2(this.request, "Received the Aspera job start event.");
					}
					finally
					{
						this.SignalStartJob();
					}

					break;
				case TransferEvent.Stop:
					try
					{
						this.log.LogInformation2(this.request, "Received the Aspera job stop event.");
					}
					finally
					{
						this.SignalStopJob();
					}

					break;
			}
		}

		/// <summary>
		/// Decides a file's status from its FileStats. Completed wins; otherwise the error code
		/// picks a non-retryable error, a non-retryable warning or a retryable error. The result is
		/// stored with Upsert and returned. Null stats give None and leave the repository
		/// untouched.
		/// </summary>
		private TransferPathStatus UpdateJobTransferPath(FileStats stats)
		{
			if (stats == null)
			{
				return TransferPathStatus.None;
			}

			var transferPath = this.GetJobTransferPath(stats.name);

			if (stats.state == FileState.Completed)
			{
				transferPath.Status = TransferPathStatus.CompletedSuccessfully;
				// Undoes the single TotalFailedFiles increment made when this path's RetryCount
				// first reached 1. For example, fail, fail, complete adds 1 and then removes 1,
				// leaving no net failure.
				if (transferPath.RetryCount > 0)
				{
					this.sessionStatistics.TotalFailedFiles--;
				}

				this.repository.Upsert(transferPath);
				return transferPath.Status;
			}

			switch (stats.errCode)
			{
				case 5: // FASP_ERR_LICENSE
				case 9: // FASP_ERR_FILE_IO
				case 29: // FASP_ERR_TIMEOUT
				case 30: // FASP_ERR_CANCEL
				case 38: // FASP_ERR_AUTHORIZE
				case 41: // FASP_ERR_CONNECT
				case 55: // FASP_ERR_NO_FILE
				case 56: // FASP_ERR_FILE_ATTR
					transferPath.Status = TransferPathStatus.NonRetryableError;
					// Each file with one of these codes counts one fatal error, which makes
					// SetStatus report Failed.
					this.sessionStatistics.TotalFatalErrors++;
					break;
				case 28: // FASP_ERR_FILE_EOF
					transferPath.Status = TransferPathStatus.NonRetryableWarning;
					break;
				// Any other code is retryable. RetryCount grows with each failure, but the file is
				// counted as failed only once, on its first failure.
				default:
					{
						transferPath.Status = TransferPathStatus.RetryableError;
						transferPath.RetryCount++;

						if (transferPath.RetryCount == 1)
						{
							this.sessionStatistics.TotalFailedFiles++;
						}

						break;
					}
			}

			this.repository.Upsert(transferPath);
			return transferPath.Status;
		}

		/// <summary>
		/// Keeps the first non-empty session id; later values, even different ones, are ignored.
		/// </summary>
		private void SetServerSideJobId(string value)
		{
			if (this.ServerSideJobId.HasValue)
			{
				return;
			}

			if (string.IsNullOrEmpty(value))
			{
				return;
			}

			lock (SyncRoot)
			{
				this.serverSideSessionId = new Guid(value);
			}
		}

		/// <summary>
		/// Publishes the job totals plus this session's counters. Unforced calls are skipped when
		/// the context has RefreshTransferStatistics false. A null context does not skip them,
		/// since null compared to false is not equal.
		/// </summary>
		private void PublishStatistics(bool force = false)
		{
			if (!force)
			{
				if (this.context?.RefreshTransferStatistics == false)
				{
					return;
				}
			}

			// Works on a copy so the job statistics stay unchanged; only ApplyResults adds the
			// session counters permanently.
			var statistics = this.jobStatistics.DeepCopy();
			this.CombineSessionStatistics(statistics);

			// The context receives statistics only once this session has written some bytes; the
			// log always receives them.
			if (this.sessionStatistics.TotalTransferredBytes > 0)
			{
				this.context?.PublishTransferStatistics(this.request, statistics, force);
			}

			this.log.LogStatistics2(this.request, statistics, force);
		}

		/// <summary>
		/// Records a file-level issue for a non-zero error code. If the code's tags lack Error, the
		/// issue gets Warning, or Error once the job retry attempt exceeds the configured maximum.
		/// </summary>
		private void PublishFileTransferIssue(FileStats statistics)
		{
			if (statistics == null)
			{
				return;
			}

			if (statistics.errCode == 0)
			{
				return;
			}

			var transferTag = ToIssueTags(statistics.errCode);
			if (transferTag.HasFlag(IssueAttributes.Error) == false)
			{
				transferTag |= this.GetWarningErrorAttribute();
			}

			var transferPath = this.GetJobTransferPath(statistics.name);

			var issue = new TransferIssue
			{
				Attributes = IssueAttributes.File | transferTag,
				Code = statistics.errCode,
				MaxRetryAttempts = this.configuration.MaxJobRetryAttempts,
				Message = AsperaErrorHelper.GetErrorMessage(statistics.errCode),
				Path = transferPath.Path,
				RetryAttempt = transferPath.RetryCount,
			};

			this.PublishTransferIssue(issue);

			this.log.LogError2(this.request, "Received the Aspera '{SourcePath}' file error event.", statistics.name);
		}

		/// <summary>
		/// Records a job-level issue for a non-zero session error code, with no path and the job's
		/// retry attempt. The Warning or Error attribute is always combined with the code's tags,
		/// so code 5 on the first attempt carries Warning, License and Error together.
		/// </summary>
		private void PublishSessionTransferIssue(SessionStats statistics)
		{
			if (statistics == null)
			{
				return;
			}

			if (statistics.ErrorCode == 0)
			{
				return;
			}

			var issue = new TransferIssue
			{
				Attributes = IssueAttributes.Job | this.GetWarningErrorAttribute() | ToIssueTags(statistics.ErrorCode),
				Code = statistics.ErrorCode,
				MaxRetryAttempts = this.configuration.MaxJobRetryAttempts,
				Message = AsperaErrorHelper.GetDisplayErrorMessage(statistics),
				Path = null,
				RetryAttempt = this.jobStatistics.RetryAttempt,
			};

			this.PublishTransferIssue(issue);
		}

		/// <summary>
		/// Index is one-based and follows the number of stored issues; for example, the third issue
		/// gets Index 3. The issue is kept for ApplyResults and also pushed to the context at once.
		/// </summary>
		private void PublishTransferIssue(TransferIssue issue)
		{
			issue.Index = this.issues.Count + 1;
			issue.Timestamp = DateTime.Now;
			this.issues.Add(issue);
			this.context?.PublishTransferPathIssue(this.request, issue);
		}

		/// <summary>
		/// Writes the status and the written bytes onto the repository path, then sets timestamps
		/// by status. Cancelled sets both start and end, and Processing sets start. Errors and
		/// success set end, while other statuses leave the times as they were. It then publishes a
		/// progress result built from the stored path.
		/// </summary>
		private void PublishTransferPathProgress(FileStats statistics, TransferPathStatus status)
		{
			if (statistics == null)
			{
				return;
			}

			var transferPath = this.GetJobTransferPath(statistics.name);

			transferPath.Status = status;
			transferPath.BytesTransferred = statistics.writtenBytes;

			switch (status)
			{
				case TransferPathStatus.Cancelled:
					transferPath.StartTime = DateTime.Now;
					transferPath.EndTime = DateTime.Now;
					break;
				case TransferPathStatus.Processing:
					transferPath.StartTime = DateTime.Now;
					break;
				case TransferPathStatus.RetryableError:
				case TransferPathStatus.NonRetryableError:
				case TransferPathStatus.CompletedSuccessfully:
					transferPath.EndTime = DateTime.Now;
					break;
			}

			this.repository.Upsert(transferPath);

			var result = new TransferPathResult
			{
				BytesTransferred = transferPath.BytesTransferred,
				EndTime = transferPath.EndTime,
				Path = transferPath.Path,
				Status = status,
				StartTime = transferPath.StartTime,
			};

			this.context?.PublishTransferPathProgress(this.request, result);
		}

		/// <summary>
		/// Any fatal error means Failed. Completed needs no session error, no failed files and at
		/// least one transferred file. Anything else, including a session with zero transferred
		/// files, is CompletedWithErrors.
		/// </summary>
		private void SetStatus()
		{
			if (this.sessionStatistics.TotalFatalErrors > 0)
			{
				this.Status = TransferStatus.Failed;
				return;
			}

			if (!this.sessionStatistics.SessionError && this.sessionStatistics.TotalFailedFiles == 0 && this.sessionStatistics.TotalTransferredFiles > 0)
			{
				this.Status = TransferStatus.Completed;
				return;
			}

			this.Status = TransferStatus.CompletedWithErrors;
		}

		/// <summary>
		/// Finds the repository entry for an SDK file name. It tries the name with '/' replaced by
		/// the platform separator, then the raw name, both at order 0. An unknown name is added as
		/// Processing with the next order; for example, 3 stored paths give order 4. Convert throws
		/// when the name is null or empty.
		/// </summary>
		private JobTransferPath GetJobTransferPath(string path)
		{
			const int noOrder = 0;

			var cleanPath = AsperaPathHelper.Convert(path);

			var result = this.repository.SelectByKey(this.CreateTransferPath(cleanPath, noOrder)) ?? this.repository.SelectByKey(this.CreateTransferPath(path, noOrder));

			if (null == result)
			{
				var order = this.repository.Count + 1;
				result = new JobTransferPath
				{
					Path = this.CreateTransferPath(path, order),
					Status = TransferPathStatus.Processing,
				};
				this.repository.Upsert(result);
			}

			return result;
		}

		/// <summary>
		/// Builds a path for lookup or insertion, taking the direction and target path from the
		/// request and leaving the target file name null.
		/// </summary>
		private TransferPath CreateTransferPath(string path, int order)
		{
			return new TransferPath
			{
				Direction = this.request.Direction,
				Order = order,
				SourcePath = path,
				TargetFileName = null,
				TargetPath = this.request.TargetPath,
			};
		}

		/// <summary>
		/// Returns Error once the job retry attempt passes the configured maximum, otherwise
		/// Warning. For example, a maximum of 2 gives Warning on attempts 0 to 2 and Error on
		/// attempt 3.
		/// </summary>
		private IssueAttributes GetWarningErrorAttribute()
		{
			return this.jobStatistics.RetryAttempt > this.configuration.MaxJobRetryAttempts ? IssueAttributes.Error : IssueAttributes.Warning;
		}

		/// <summary>
		/// Maps an Aspera error code to issue attributes; null and any code not listed give None.
		/// </summary>
		private static IssueAttributes ToIssueTags(int? errorCode)
		{
			switch (errorCode)
			{
				case 13: // FASP_ERR_IO
				case 15: // FASP_ERR_INTERNAL
				case 40: // FASP_ERR_EVENT_CALLBACK
					return IssueAttributes.Transfer | IssueAttributes.Logic;

				case 42: // FASP_ERR_CONGESTION_CTL
					return IssueAttributes.Pause;

				case 4: // FASP_ERR_ARGS
					return IssueAttributes.Argument | IssueAttributes.Transfer;

				case 19:
				case 34: // FASP_INFO_CONNECTION_ONLY
					return IssueAttributes.Cancelled;

				case 5: // FASP_ERR_LICENSE
					return IssueAttributes.License | IssueAttributes.Error;

				case 35: // FASP_ERR_NO_TRANSFER_RATE
				case 36: // FASP_ERR_BAD_TRANSFER_RATE
					return IssueAttributes.TransferRate | IssueAttributes.Transfer;

				case 41: // FASP_ERR_CONNECT
					return IssueAttributes.Connect | IssueAttributes.Error;

				case 55: // FASP_ERR_NO_FILE
					return IssueAttributes.NotFound | IssueAttributes.Error;

				case 56: // FASP_ERR_FILE_ATTR
					return IssueAttributes.Invalid | IssueAttributes.Error;

				case 9: // FASP_ERR_FILE_IO
				case 10: // FASP_ERR_FILE_BUSY
				case 29: // FASP_ERR_TIMEOUT
				case 30: // FASP_ERR_CANCEL
				case 38: // FASP_ERR_AUTHORIZE
					return IssueAttributes.Job;

				case 25: // FASP_ERR_DISK_FULL
					return IssueAttributes.Disk | IssueAttributes.Transfer;

				default:
					return IssueAttributes.None;
			}
		}
	}
}
