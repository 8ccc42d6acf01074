using System;
using Relativity.Transfer.Job;

namespace Relativity.Transfer.Issues
{
	/// <summary>
	/// Represents a builder for the <see cref="ITransferIssue"/> class.
	/// </summary>
	internal class TransferIssueBuilder : ITransferIssueBuilder
	{
		/// <summary>
		/// Represents a transfer issue.
		/// </summary>
		protected TransferIssue TransferIssue;

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferIssueBuilder"/> class.
		/// </summary>
		public TransferIssueBuilder()
		{
			// A builder wraps a single issue instance, so calling Build again returns that same
			// object and changes its timestamp.
			this.TransferIssue = new TransferIssue();
		}

		/// <summary>
		/// Sets <see cref="IssueAttributes"/> for the new object.
		/// </summary>
		/// <param name="attributes">
		/// The attribute object.
		/// </param>
		/// <returns>
		/// The <see cref="ITransferIssueBuilder"/>.
		/// </returns>
		public ITransferIssueBuilder WithAttributes(IssueAttributes attributes)
		{
			this.TransferIssue.Attributes = attributes;
			return this;
		}

		/// <summary>
		/// Sets maximum number of file retries.
		/// </summary>
		/// <param name="maxRetryAttempts">
		/// The maximum number of file retries.
		/// </param>
		/// <returns>
		/// The <see cref="ITransferIssueBuilder"/>.
		/// </returns>
		public ITransferIssueBuilder WithMaxRetryAttempts(int maxRetryAttempts)
		{
			this.TransferIssue.MaxRetryAttempts = maxRetryAttempts;
			return this;
		}

		/// <summary>
		/// Sets actual number of file retries.
		/// </summary>
		/// <param name="retryAttempt">
		/// The actual number of file retries.
		/// </param>
		/// <returns>
		/// The <see cref="ITransferIssueBuilder"/>.
		/// </returns>
		public ITransferIssueBuilder WithRetryAttempt(int retryAttempt)
		{
			this.TransferIssue.RetryAttempt = retryAttempt;
			return this;
		}

		/// <summary>
		/// Copies data from a source job path.
		/// </summary>
		/// <param name="jobPath">
		/// Source job path.
		/// </param>
		/// <returns>
		/// The <see cref="ITransferIssueBuilder"/>.
		/// </returns>
		/// <exception cref="ArgumentNullException">
		/// Thrown when <paramref name="jobPath"/> is null.
		/// </exception>
		public ITransferIssueBuilder FromJobPath(JobTransferPath jobPath)
		{
			if (jobPath == null)
			{
				throw new ArgumentNullException(nameof(jobPath));
			}

			this.TransferIssue.Path = jobPath.Path;
			// Sets the retry count from the job path, replacing any value set earlier by
			// WithRetryAttempt.
			this.TransferIssue.RetryAttempt = jobPath.RetryCount;
			return this;
		}

		/// <summary>
		/// Copies data from a source path.
		/// </summary>
		/// <param name="jobPath">
		/// Source job path.
		/// </param>
		/// <returns>
		/// The <see cref="ITransferIssueBuilder"/>.
		/// </returns>
		public ITransferIssueBuilder FromPath(TransferPath jobPath)
		{
			// A null path is accepted here, unlike FromJobPath.
			this.TransferIssue.Path = jobPath;
			return this;
		}

		/// <summary>
		/// Sets issue index.
		/// </summary>
		/// <param name="index">
		/// The issue index.
		/// </param>
		/// <returns>
		/// The <see cref="ITransferIssueBuilder"/>.
		/// </returns>
		public ITransferIssueBuilder WithIndex(int index)
		{
			this.TransferIssue.Index = index;
			return this;
		}

		/// <summary>
		/// Sets issue error message.
		/// </summary>
		/// <param name="message">
		/// The error message.
		/// </param>
		/// <returns>
		/// The <see cref="ITransferIssueBuilder"/>.
		/// </returns>
		public ITransferIssueBuilder WithMessage(string message)
		{
			this.TransferIssue.Message = message;
			return this;
		}

		/// <summary>
		/// Sets the value whether the issue is retryable.
		/// </summary>
		/// <param name="retrayable">
		/// The value that indicates whether the issue is retryable.
		/// </param>
		/// <returns>
		/// The <see cref="ITransferIssueBuilder"/>.
		/// </returns>
		public ITransferIssueBuilder WithRetryable(bool retrayable)
		{
			this.TransferIssue.IsRetryable = retrayable;
			return this;
		}

		/// <summary>
		/// Returns a ready-to-use transfer issue object.
		/// </summary>
		/// <returns>
		/// The <see cref="ITransferIssue"/>.
		/// </returns>
		public ITransferIssue Build()
		{
			// Local time is stamped at build, not at creation of the builder.
			this.TransferIssue.Timestamp = DateTime.Now;
			return this.TransferIssue;
		}
	}
}
