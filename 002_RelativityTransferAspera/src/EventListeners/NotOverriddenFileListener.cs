namespace Relativity.Transfer.Aspera.EventListeners
{
	using System;
	using global::Aspera.Transfer;

	/// <summary>
	/// The file event handler used when <see cref="AsperaClientConfiguration.ReportNotOverriddenFiles"/> is set:
	/// the engine then reports each file the overwrite policy kept at the target, and each one becomes a
	/// warning issue.
	/// </summary>
	internal class NotOverriddenFileListener : ListenerHandlerTransferEvent
	{
		public NotOverriddenFileListener(ITransferRequest request, ITransferJobService jobService, ITransferLog log, AsperaClientConfiguration configuration)
			: base(request, jobService, log, configuration)
		{
		}

		/// <inheritdoc />
		protected override void OnFileSkipped(TransferPath path, FileStats file)
		{
			this.Log.LogTransferWarning(this.Request, "The '{TargetPath}' target of the '{SourcePath}' file already exists and was not overwritten ({OverwritePolicy}).", path.TargetPath, path.SourcePath, this.Configuration.OverwritePolicy, LogRedaction.OnPositions(0, 1));
			this.RaiseIssue(new TransferIssue
			{
				Attributes = IssueAttributes.File | IssueAttributes.Overwrite | IssueAttributes.Warning,
				MaxRetryAttempts = this.Configuration.MaxJobRetryAttempts,
				Message = AsperaErrorHelper.GetErrorMessage(AsperaErrorCodes.AlreadyExistsError, null),
				Path = path,
				RetryAttempt = this.JobService.Statistics.RetryAttempt,
				Timestamp = DateTime.Now,
			});
		}
	}
}
