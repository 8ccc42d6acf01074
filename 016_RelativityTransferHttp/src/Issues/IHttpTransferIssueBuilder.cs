using System;

namespace Relativity.Transfer.Http.Issues
{
	/// <summary>
	/// The http transfer issue builder interface.
	/// </summary>
	internal interface IHttpTransferIssueBuilder : ITransferIssueBuilder
	{
		/// <summary>
		/// The create from exception.
		/// </summary>
		/// <param name="path">
		/// The path.
		/// </param>
		/// <param name="exception">
		/// The exception.
		/// </param>
		/// <returns>
		/// The <see cref="IHttpTransferIssueBuilder"/>.
		/// </returns>
		IHttpTransferIssueBuilder CreateFromException(TransferPath path, Exception exception);
	}
}
