namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a builder interface for <see cref="ITransferIssue"/> objects.
	/// </summary>
	public interface ITransferIssueBuilder
	{
		/// <summary>
		/// Sets the attributes metadata for an issue.
		/// </summary>
		/// <param name="attributes">
		/// The attributes to set.
		/// </param>
		/// <returns>
		/// The builder object for chaining commands.
		/// </returns>
		ITransferIssueBuilder WithAttributes(IssueAttributes attributes);

		/// <summary>
		/// Sets the retry attempt of the issue.
		/// </summary>
		/// <param name="retryAttempt">
		/// The attempt number to set.
		/// </param>
		/// <returns>
		/// The builder object for chaining commands.
		/// </returns>
		ITransferIssueBuilder WithRetryAttempt(int retryAttempt);

		/// <summary>
		/// Sets the maximum retry attempt of the issue.
		/// </summary>
		/// <param name="maxRetryAttempts">
		/// The maximum attempt number to set.
		/// </param>
		/// <returns>
		/// The builder object for chaining commands.
		/// </returns>
		ITransferIssueBuilder WithMaxRetryAttempts(int maxRetryAttempts);

		/// <summary>
		/// Administers the transfer path to the issue.
		/// </summary>
		/// <param name="jobPath">
		/// The job transfer path to administer.
		/// </param>
		/// <returns>
		/// The builder object for chaining commands.
		/// </returns>
		ITransferIssueBuilder FromJobPath(JobTransferPath jobPath);

		/// <summary>
		/// Administers the transfer path to the issue.
		/// </summary>
		/// <param name="jobPath">
		/// The transfer path to administer.
		/// </param>
		/// <returns>
		/// The builder object for chaining commands.
		/// </returns>
		ITransferIssueBuilder FromPath(TransferPath jobPath);

		/// <summary>
		/// Sets the index of the issue.
		/// </summary>
		/// <param name="index">
		/// The index to set.
		/// </param>
		/// <returns>
		/// The builder object for chaining commands.
		/// </returns>
		ITransferIssueBuilder WithIndex(int index);

		/// <summary>
		/// Sets the message of the issue.
		/// </summary>
		/// <param name="message">
		/// The message to set.
		/// </param>
		/// <returns>
		/// The builder object for chaining commands.
		/// </returns>
		ITransferIssueBuilder WithMessage(string message);

		/// <summary>
		/// Sets the flag on the issue that determines whether it retryable.
		/// </summary>
		/// <param name="retrayable">
		/// The flag to set.
		/// </param>
		/// <returns>
		/// The builder object for chaining commands.
		/// </returns>
		ITransferIssueBuilder WithRetryable(bool retrayable);

		/// <summary>
		/// Performs the build of the <see cref="ITransferIssue"/> instance.
		/// </summary>
		/// <returns>
		/// The built instance of <see cref="ITransferIssue"/> object.
		/// </returns>
		ITransferIssue Build();
	}
}
