namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Represents a non-fatal error that occurs in transfer
	/// and can be both recoverable or unrecoverable.
	/// </summary>
	public interface ITransferIssue : IEquatable<ITransferIssue>
	{
		/// <summary>
		/// Gets the issue attributes.
		/// </summary>
		IssueAttributes Attributes { get; }

		/// <summary>
		/// Gets the code of the issue.
		/// </summary>
		/// <remarks>
		/// Each transfer client (type of <see cref="WellKnownTransferClient"/>) have it's own mapping of
		/// this code for errors that occurs in transfer.
		/// </remarks>
		int? Code { get; }

		/// <summary>
		/// Gets the ordering for an issue (ascending).
		/// It is meant as a simple unique identifier of an issue.
		/// </summary>
		int Index { get; }

		/// <summary>
		/// Gets or sets the maximum of retry attempts that can be made based on conditions for a transfer request.
		/// </summary>
		int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets the message that describes the issue.
		/// </summary>
		string Message { get; }

		/// <summary>
		/// Gets the associated transfer path where the issue has occured.
		/// </summary>
		TransferPath Path { get; }

		/// <summary>
		/// Gets a value indicating whether the issue is retryable.
		/// </summary>
		bool IsRetryable { get; }

		/// <summary>
		/// Gets and sets the retry attempt index in which the issue has occured.
		/// </summary>
		int RetryAttempt { get; set; }

		/// <summary>
		/// Gets the timestamp by which the issue occured (UTC time).
		/// </summary>
		DateTime Timestamp { get; }
	}
}
