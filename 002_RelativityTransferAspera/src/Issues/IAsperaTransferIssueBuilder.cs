using System;
using Aspera.Transfer;

namespace Relativity.Transfer.Aspera.Issues
{
	/// <summary>
	/// Instances create <see cref="TransferIssue"/> exceptions from native Aspera exceptions, stats, and more.
	/// </summary>
	internal interface IAsperaTransferIssueBuilder : ITransferIssueBuilder
	{
		/// <summary>
		/// Creates an instance of <see cref="TransferIssue"/> from a transfer session's stats.
		/// </summary>
		/// <remarks>
		/// If the session has no exceptions, this method returns an unmodified instance of <see cref="ITransferIssueBuilder"/>
		/// </remarks>
		/// <param name="statistics">the Aspera's library's native transfer session stats.</param>
		/// <returns>This instance or new instance of <see cref="ITransferIssueBuilder"/>.</returns>
		/// <exception cref="ArgumentNullException">Is thrown when <paramref name="statistics"/> is null.</exception>
		ITransferIssueBuilder CreateFromStatistics(SessionStats statistics);

		/// <summary>
		/// Creates an instance of <see cref="TransferIssue"/> from a transfer path's stats.
		/// </summary>
		/// <remarks>
		/// If the session has no error description and success is false, this method returns an unmodified instance of <see cref="ITransferIssueBuilder"/>
		/// </remarks>
		/// <param name="statistics">the Aspera's library's native transfer path stats.</param>
		/// <returns>This instance or new instance of <see cref="ITransferIssueBuilder"/>.</returns>
		/// <exception cref="ArgumentNullException">Is thrown when <paramref name="statistics"/> is null.</exception>
		ITransferIssueBuilder CreateFromStatistics(FileStats statistics);
	}
}
