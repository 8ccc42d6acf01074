namespace Relativity.Transfer.Aspera.EventListeners
{
	using System;
	using System.Collections.Concurrent;
	using System.Linq;
	using System.Threading;
	using System.Threading.Tasks;
	using global::Aspera.Transfer;
	using Relativity.Transfer.Paths;

	/// <summary>
	/// Handles the file events: each file added to the session is awaited here until the engine reports
	/// it completed, skipped, failed or cancelled; its progress is published to the request's context, a
	/// failure becomes an issue, and the engine's error code decides the path status.
	/// </summary>
	internal class ListenerHandlerTransferEvent : ListenerHandlerBase
	{
		private readonly ConcurrentDictionary<TransferPath, PendingPath> pendingPaths = new ConcurrentDictionary<TransferPath, PendingPath>();

		public ListenerHandlerTransferEvent(ITransferRequest request, ITransferJobService jobService, ITransferLog log, AsperaClientConfiguration configuration)
			: base(request, jobService, log, configuration)
		{
		}

		/// <summary>
		/// Starts awaiting the path's result; call it before the path is added to the session.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		public void Expect(TransferPath path)
		{
			this.pendingPaths[path] = new PendingPath(path);
		}

		/// <summary>
		/// Waits for the result of a path given to <see cref="Expect"/>.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>The path result.</returns>
		public TransferPathResult WaitPath(TransferPath path, CancellationToken token)
		{
			PendingPath pending;
			if (!this.pendingPaths.TryGetValue(path, out pending))
			{
				throw new InvalidOperationException($"The '{path.SourcePath}' path is not awaited.");
			}

			try
			{
				pending.Completion.Task.Wait(token);
				return pending.Completion.Task.Result;
			}
			finally
			{
				this.pendingPaths.TryRemove(path, out pending);
			}
		}

		/// <inheritdoc />
		protected override void OnHandleEvent(AsperaEvent asperaEvent)
		{
			FileStats file = asperaEvent.FileStats;
			// Paths with the same source each have their own slot: an event goes to the first one still awaited.
			PendingPath pending = file == null || string.IsNullOrEmpty(file.name) ? null : this.pendingPaths.Values.FirstOrDefault(x => !x.Completion.Task.IsCompleted && GetKey(x.Path.SourcePath) == GetKey(file.name));
			switch (asperaEvent.TransferEvent)
			{
				case TransferEvent.Destination:
					if (pending != null)
					{
						pending.StartTime = DateTime.Now;
						this.Publish(pending, TransferPathStatus.Transferring, file.writtenBytes, null);
					}

					break;

				case TransferEvent.File:
					if (pending != null)
					{
						if (file.state == FileState.Skipped)
						{
							this.OnFileSkipped(pending.Path, file);
							this.Complete(pending, TransferPathStatus.Skipped, file.writtenBytes);
						}
						else
						{
							this.Complete(pending, file.state == FileState.Completed ? TransferPathStatus.Successful : TransferPathStatus.Failed, file.writtenBytes);
						}
					}

					break;

				case TransferEvent.FileError:
					if (pending != null)
					{
						this.Log.LogTransferError(this.Request, "Received the Aspera file error event. errDescription={errDescription}, errCode={errCode}", file.errDescription, file.errCode);
						IssueAttributes attributes = AsperaErrorHelper.GetIssueAttributes(file.errCode, file.errDescription ?? string.Empty, this.Configuration);
						TransferPathStatus status = this.ResolveStatus(file.errCode, attributes);
						this.RaiseIssue(new TransferIssue
						{
							Attributes = IssueAttributes.File | attributes | (status == TransferPathStatus.Fatal ? IssueAttributes.Error : this.GetWarningErrorAttribute()),
							Code = file.errCode,
							MaxRetryAttempts = this.Configuration.MaxJobRetryAttempts,
							Message = AsperaErrorHelper.GetErrorMessage(file.errCode, file.errDescription),
							Path = pending.Path,
							RetryAttempt = this.JobService.Statistics.RetryAttempt,
							Timestamp = DateTime.Now,
						});
						this.Complete(pending, status, file.writtenBytes);
					}

					break;

				case TransferEvent.Cancelled:
					if (pending != null)
					{
						this.Complete(pending, TransferPathStatus.Canceled, file.writtenBytes);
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
					foreach (PendingPath path in this.pendingPaths.Values)
					{
						this.Complete(path, remaining, 0);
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

		private static string GetKey(string path)
		{
			return AsperaPathHelper.Convert(path);
		}

		private TransferPathStatus ResolveStatus(int errorCode, IssueAttributes attributes)
		{
			TransferPathStatus status;
			if (errorCode == AsperaErrorCodes.NoSuchFileError)
			{
				status = TransferPathStatus.FileNotFound;
			}
			else if (attributes.HasFlag(IssueAttributes.ReadWritePermissions))
			{
				status = TransferPathStatus.PermissionsError;
			}
			else if (attributes.HasFlag(IssueAttributes.InvalidPath))
			{
				status = TransferPathStatus.BadPathError;
			}
			else if (errorCode == AsperaErrorCodes.UserCancelError)
			{
				status = TransferPathStatus.Canceled;
			}
			else if (attributes.HasFlag(IssueAttributes.Permanent))
			{
				status = TransferPathStatus.Fatal;
			}
			else
			{
				status = TransferPathStatus.Failed;
			}

			// The retry settings decide whether a missing file, a permission or a bad path error can be retried.
			return new PathStatusResolver(this.Configuration).Resolve(status);
		}

		private void Complete(PendingPath pending, TransferPathStatus status, long bytes)
		{
			TransferPathResult result = this.Publish(pending, status, bytes, DateTime.Now);
			pending.Completion.TrySetResult(result);
		}

		private TransferPathResult Publish(PendingPath pending, TransferPathStatus status, long bytes, DateTime? endTime)
		{
			TransferPathResult result = new TransferPathResult
			{
				BytesTransferred = bytes,
				EndTime = endTime,
				Path = pending.Path,
				StartTime = pending.StartTime ?? endTime,
				Status = status,
			};

			this.Request.Context?.PublishTransferPathProgress(this.Request, result);
			return result;
		}

		private class PendingPath
		{
			public PendingPath(TransferPath path)
			{
				this.Path = path;
			}

			public TransferPath Path { get; }

			public TaskCompletionSource<TransferPathResult> Completion { get; } = new TaskCompletionSource<TransferPathResult>();

			public DateTime? StartTime { get; set; }
		}
	}
}
