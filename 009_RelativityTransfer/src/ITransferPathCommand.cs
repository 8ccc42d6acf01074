namespace Relativity.Transfer
{
	using System.Collections.Generic;
	using System.Threading;

	/// <summary>
	/// Represents an executable command of a transfer path allowing pre- and post-execution tasks.
	/// </summary>
	public interface ITransferPathCommand
	{
		/// <summary>
		/// Gets the issues created during execution of the last <see cref="TransferPath"/>.
		/// </summary>
		IReadOnlyList<ITransferIssue> Issues { get; }

		/// <summary>
		/// Executes the transfer path command logic.
		/// </summary>
		/// <param name="path">
		/// The transfer path to execute with.
		/// </param>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// The result of <see cref="TransferPathResult"/> that describes the the status of string.
		/// </returns>
		TransferPathResult Execute(TransferPath path, CancellationToken token);

		/// <summary>
		/// Executes the transfer path command logic before <see cref="Execute"/> action.
		/// </summary>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		void PreExecute(CancellationToken token);

		/// <summary>
		/// Executes the transfer path command logic after <see cref="Execute"/> action.
		/// </summary>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		void PostExecute(CancellationToken token);
	}
}
