namespace Relativity.Transfer.FileShare.Issues
{
	using System;

	/// <summary>
	/// Represents an abstract object to build <see cref="TransferIssue"/> instances for file share transfers.
	/// </summary>
	internal interface IFileshareTransferIssueBuilder : ITransferIssueBuilder
	{
		/// <summary>
		/// Initializes the issue from the specified error message.
		/// </summary>
		/// <param name="errorMessage">
		/// The error message.
		/// </param>
		/// <returns>
		/// The <see cref="IFileshareTransferIssueBuilder"/> instance.
		/// </returns>
		new IFileshareTransferIssueBuilder CreateFromErrorMessage(string errorMessage);

		/// <summary>
		/// Initializes the issue from the specified path and exception.
		/// </summary>
		/// <param name="path">
		/// The transfer path.
		/// </param>
		/// <param name="exception">
		/// The exception.
		/// </param>
		/// <returns>
		/// The <see cref="IFileshareTransferIssueBuilder"/> instance.
		/// </returns>
		new IFileshareTransferIssueBuilder CreateFromException(TransferPath path, Exception exception);
	}
}
