/*
 * Turns the FASP session's events into the job's outcome: an error event records a message and a
 * failed or fatal status and raises a job issue, while a stop event settles the status from the
 * failed file count. The transfer command reads ErrorMessage and the status after its start and
 * stop waits, which the base class releases only after this handler returns.
 */
namespace Relativity.Transfer.Aspera.EventListeners
{
	using global::Aspera.Transfer;

	/// <summary>
	/// Handles the session's events: its start, its end, and its failure, which fails the job (fatally
	/// for authentication and license errors) and becomes an issue.
	/// </summary>
	internal class ListenerHandlerSession : ListenerHandlerBase
	{
		public ListenerHandlerSession(ITransferRequest request, ITransferJobService jobService, ITransferLog log, AsperaClientConfiguration configuration)
			: base(request, jobService, log, configuration)
		{
		}

		/// <summary>
		/// Gets the session error message, or <c>null</c> when the session has not failed.
		/// </summary>
		public string ErrorMessage { get; private set; }

		/// <inheritdoc />
		protected override void OnHandleEvent(AsperaEvent asperaEvent)
		{
			SessionStats stats = asperaEvent.SessionStats;
			switch (asperaEvent.TransferEvent)
			{
				case TransferEvent.Start:
					this.Log.LogTransferInformation(this.Request, "Started the Aspera transfer session {SessionId} with the '{Host}' host.", stats?.SessionId, this.Configuration.Host);
					break;

				case TransferEvent.Error:
					string message = AsperaErrorHelper.GetDisplayErrorMessage(stats);
					bool fatal = AsperaErrorStatistics.IsFatal(stats);
					this.ErrorMessage = message;
					this.Status = fatal ? TransferStatus.Fatal : TransferStatus.Failed;
					this.Log.LogTransferError(this.Request, "The Aspera transfer session experienced an error. {SessionStats}, Message: {Message}", stats, message);
					this.JobService.Statistics.JobError = true;
					this.JobService.Statistics.JobErrorCode = stats.ErrorCode;
					this.JobService.Statistics.JobErrorMessage = message;
					// A fatal error is an Error issue at once; other errors stay a Warning until
					// the job reaches its last retry attempt.
					this.RaiseIssue(this.CreateIssueBuilder()
						.CreateFromStatistics(stats)
						.WithAttributes(IssueAttributes.Job | (fatal ? IssueAttributes.Error : this.GetWarningErrorAttribute()) | AsperaErrorHelper.GetIssueAttributes(stats.ErrorCode, stats.ErrorDescription ?? string.Empty, this.Configuration))
						.WithMaxRetryAttempts(this.Configuration.MaxJobRetryAttempts)
						.WithRetryAttempt(this.JobService.Statistics.RetryAttempt)
						.Build());
					break;

				case TransferEvent.Stop:
					// A stop after an error keeps Failed or Fatal; otherwise a session with
					// FilesFailed of 2 ends Failed, and one with 0 or no statistics ends
					// Successful.
					if (this.Status != TransferStatus.Failed && this.Status != TransferStatus.Fatal)
					{
						this.Status = stats != null && stats.FilesFailed > 0 ? TransferStatus.Failed : TransferStatus.Successful;
					}

					this.Log.LogTransferInformation(this.Request, "The Aspera transfer session ended. {SessionStats}", stats);
					break;
			}
		}
	}
}
