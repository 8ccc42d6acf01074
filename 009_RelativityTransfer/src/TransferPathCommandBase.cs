namespace Relativity.Transfer
{
	using System;
	using System.Collections.Concurrent;
	using System.Collections.Generic;
	using System.Linq;
	using System.Threading;

	/// <summary>
	/// The base of the clients' path commands: the transfer engine runs <see cref="Execute"/> for each
	/// path; the client transfers it in <see cref="OnExecute"/> and reports its issues, statistics and
	/// large-file progress through the helpers here.
	/// </summary>
	public abstract class TransferPathCommandBase : ITransferPathCommand
	{
		private readonly ConcurrentQueue<ITransferIssue> issues = new ConcurrentQueue<ITransferIssue>();

		private readonly ClientConfiguration configuration;

		protected TransferPathCommandBase(ITransferLog log, ITransferRequest request, ITransferJobService jobService, IFileSystemService fileSystemService, ClientConfiguration configuration)
		{
			this.Log = log ?? throw new ArgumentNullException(nameof(log));
			this.Request = request ?? throw new ArgumentNullException(nameof(request));
			this.JobService = jobService ?? throw new ArgumentNullException(nameof(jobService));
			this.FileSystemService = fileSystemService ?? throw new ArgumentNullException(nameof(fileSystemService));
			this.configuration = configuration ?? throw new ArgumentNullException(nameof(configuration));
		}

		public IReadOnlyList<ITransferIssue> Issues => this.issues.ToList();

		protected IFileSystemService FileSystemService { get; }

		protected bool FileNotFoundErrorsDisabled => this.configuration.FileNotFoundErrorsDisabled;

		protected bool FilePermissionErrorsRetry => this.configuration.PermissionErrorsRetry;

		protected ITransferJobService JobService { get; }

		/// <summary>
		/// Gets the context that takes large-file progress, or null when the request's context does not want it.
		/// </summary>
		protected TransferContext LargeFileProgressProvider => this.Request.Context != null && this.Request.Context.LargeFileProgressEnabled ? this.Request.Context : null;

		protected double LargeFileProgressRateSeconds => this.Request.Context?.LargeFileProgressRateSeconds ?? TransferContext.DefaultLargeFileProgressRateSeconds;

		protected ITransferLog Log { get; }

		protected int MaxJobRetryAttempts => this.configuration.MaxJobRetryAttempts;

		protected bool OverwriteFiles => this.configuration.OverwriteFiles;

		protected ITransferRequest Request { get; }

		public TransferPathResult Execute(TransferPath path, CancellationToken token)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			return this.OnExecute(path, token);
		}

		public void PreExecute(CancellationToken token)
		{
			this.OnPreExecute(token);
		}

		public void PostExecute(CancellationToken token)
		{
			this.OnPostExecute(token);
		}

		protected abstract TransferPathResult OnExecute(TransferPath path, CancellationToken token);

		protected virtual void OnPreExecute(CancellationToken token)
		{
		}

		protected virtual void OnPostExecute(CancellationToken token)
		{
		}

		/// <summary>
		/// Gives <see cref="IssueAttributes.Warning"/> while the job has retries left, else <see cref="IssueAttributes.Error"/>.
		/// </summary>
		protected IssueAttributes GetWarningErrorAttribute()
		{
			return this.JobService.Statistics.RetryAttempt < this.MaxJobRetryAttempts ? IssueAttributes.Warning : IssueAttributes.Error;
		}

		protected void HandleCancel(TransferPathResult result)
		{
			result.Status = TransferPathStatus.Canceled;
			result.EndTime = DateTime.Now;
		}

		/// <summary>
		/// Records a path the client was refused access to: an issue, and the path's permissions-error status.
		/// </summary>
		protected TransferPathResult HandleUnauthorizedAccessException(TransferPath path, Exception exception, TransferPathResult result, int maxRetryAttempts)
		{
			this.Log.LogError(exception, "Access to the '{SourcePath}' path was denied.", path?.SourcePath, LogRedaction.OnPositions(0));
			this.RegisterIssue(new TransferIssue
			{
				Attributes = IssueAttributes.File | IssueAttributes.ReadWritePermissions | (this.FilePermissionErrorsRetry ? this.GetWarningErrorAttribute() : IssueAttributes.Error),
				Code = exception.HResult,
				MaxRetryAttempts = maxRetryAttempts,
				Message = exception.Message,
				Path = path,
				RetryAttempt = this.JobService.Statistics.RetryAttempt,
				Timestamp = DateTime.Now
			});
			result.Status = TransferPathStatus.PermissionsError;
			result.EndTime = DateTime.Now;
			return result;
		}

		protected void OnLargeFileProgress(LargeFileProgressEventArgs args)
		{
			this.Request.Context?.PublishLargeFileProgress(args);
		}

		protected void PublishLargeFileProgress(TransferPath path, long totalTransferredBytes, long totalBytes, double progress)
		{
			this.OnLargeFileProgress(new LargeFileProgressEventArgs(path, totalTransferredBytes, totalBytes, progress));
		}

		/// <summary>
		/// Publishes the job's statistics: at once after a warning, else at the context's statistics rate.
		/// </summary>
		protected void PublishTransferStatistics(bool warning)
		{
			this.JobService.PublishStatistics(warning);
		}

		/// <summary>
		/// Keeps the issue for the job's result, registers it with the job service and publishes it to the request's context.
		/// </summary>
		protected void RegisterIssue(ITransferIssue issue)
		{
			if (issue == null)
			{
				throw new ArgumentNullException(nameof(issue));
			}

			this.issues.Enqueue(issue);
			this.JobService.RegisterIssue(issue);
			this.Request.Context?.PublishTransferPathIssue(this.Request, issue);
		}
	}
}
