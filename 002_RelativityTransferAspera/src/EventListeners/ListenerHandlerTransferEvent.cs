namespace Relativity.Transfer.Aspera.EventListeners
{
	using System;
	using System.Collections.Concurrent;
	using System.Threading.Tasks;
	using global::Aspera.Transfer;
	using Relativity.Transfer.Aspera.Paths;

	/// <summary>
	/// Handles the file events: each file added to the session is awaited here until the engine reports
	/// it completed, skipped, failed or cancelled; the file's job path is found by the job service's path keys,
	/// its progress is published to the request's context, a failure becomes an issue, and the file's
	/// statistics decide the path status.
	/// </summary>
	internal class ListenerHandlerTransferEvent : ListenerHandlerBase
	{
		private readonly ConcurrentDictionary<JobTransferPath, TaskCompletionSource<TransferPathResult>> pendingPaths = new ConcurrentDictionary<JobTransferPath, TaskCompletionSource<TransferPathResult>>();
		private readonly AsperaPathStatusResolver statusResolver;

		public ListenerHandlerTransferEvent(ITransferRequest request, ITransferJobService jobService, ITransferLog log, AsperaClientConfiguration configuration)
			: base(request, jobService, log, configuration)
		{
			this.statusResolver = new AsperaPathStatusResolver(configuration);
		}

		/// <summary>
		/// Gets the result of the job path's file, given once the engine reports it; ask for it before the path is added to the session.
		/// </summary>
		/// <param name="path">The job transfer path.</param>
		/// <returns>The path result.</returns>
		public Task<TransferPathResult> GetResult(JobTransferPath path)
		{
			return this.pendingPaths.GetOrAdd(path, x => new TaskCompletionSource<TransferPathResult>()).Task;
		}

		/// <inheritdoc />
		protected override void OnHandleEvent(AsperaEvent asperaEvent)
		{
			FileStats file = asperaEvent.FileStats;
			JobTransferPath path = string.IsNullOrEmpty(file?.name) ? null : this.JobService.GetJobTransferPath(file.name);
			switch (asperaEvent.TransferEvent)
			{
				case TransferEvent.Destination:
					if (path != null)
					{
						path.StartTime = DateTime.Now;
						this.Publish(path, TransferPathStatus.Transferring, file.writtenBytes, null);
					}

					break;

				case TransferEvent.File:
				case TransferEvent.FileError:
					if (path != null)
					{
						TransferPathStatus status = this.statusResolver.Resolve(file);
						if (status == TransferPathStatus.Skipped)
						{
							this.OnFileSkipped(path.Path, file);
						}

						if (asperaEvent.TransferEvent == TransferEvent.FileError)
						{
							this.Log.LogTransferError(this.Request, "Received the Aspera file error event. errDescription={errDescription}, errCode={errCode}", file.errDescription, file.errCode);
							this.RaiseIssue(this.CreateIssueBuilder()
								.CreateFromStatistics(file)
								.FromPath(path.Path)
								.WithAttributes(IssueAttributes.File | AsperaErrorHelper.GetIssueAttributes(file.errCode, file.errDescription ?? string.Empty, this.Configuration) | (status == TransferPathStatus.Fatal ? IssueAttributes.Error : this.GetWarningErrorAttribute()))
								.WithMaxRetryAttempts(this.Configuration.MaxJobRetryAttempts)
								.WithRetryAttempt(this.JobService.Statistics.RetryAttempt)
								.Build());
						}

						this.Complete(path, status, file.writtenBytes);
					}

					break;

				case TransferEvent.Cancelled:
					if (path != null)
					{
						this.Complete(path, TransferPathStatus.Canceled, file.writtenBytes);
					}

					break;

				case TransferEvent.Error:
				case TransferEvent.Stop:
					// Paths the session never reached end with it: failed with a failed session (fatal
					// when the session can't succeed on a retry), cancelled otherwise.
					SessionStats stats = asperaEvent.SessionStats;
					TransferPathStatus remaining = asperaEvent.TransferEvent == TransferEvent.Stop
						? TransferPathStatus.Canceled
						: stats != null && AsperaErrorStatistics.IsFatal(stats) ? TransferPathStatus.Fatal : TransferPathStatus.Failed;
					foreach (JobTransferPath pending in this.pendingPaths.Keys)
					{
						this.Complete(pending, remaining, 0);
					}

					break;
			}
		}

		/// <summary>
		/// Called for a file the engine did not copy because the overwrite policy kept the file at the target.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		/// <param name="file">The file statistics.</param>
		protected virtual void OnFileSkipped(TransferPath path, FileStats file)
		{
		}

		private void Complete(JobTransferPath path, TransferPathStatus status, long bytes)
		{
			TransferPathResult result = this.Publish(path, status, bytes, DateTime.Now);
			TaskCompletionSource<TransferPathResult> completion;
			if (this.pendingPaths.TryRemove(path, out completion))
			{
				completion.TrySetResult(result);
			}
		}

		private TransferPathResult Publish(JobTransferPath path, TransferPathStatus status, long bytes, DateTime? endTime)
		{
			TransferPathResult result = new TransferPathResult
			{
				BytesTransferred = bytes,
				EndTime = endTime,
				Path = path.Path,
				StartTime = path.StartTime ?? endTime,
				Status = status,
			};

			this.Request.Context?.PublishTransferPathProgress(this.Request, result);
			return result;
		}
	}
}
