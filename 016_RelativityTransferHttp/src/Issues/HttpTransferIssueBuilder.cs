using System;
using Relativity.Transfer.Http.Paths;
using Relativity.Transfer.Issues;
using Relativity.Transfer.Paths;

namespace Relativity.Transfer.Http.Issues
{
	/// <summary>
	/// The http transfer issue builder.
	/// </summary>
	internal class HttpTransferIssueBuilder : TransferIssueBuilder, IHttpTransferIssueBuilder
	{
		public HttpTransferIssueBuilder(IPathStatusChecker pathStatusChecker, IHttpPathStatusResolver pathStatusResolver)
		{
			this.pathStatusResolver = pathStatusResolver;
			this.pathStatusChecker = pathStatusChecker;
		}

		/// <summary>
		/// The http path status resolver.
		/// </summary>
		private readonly IHttpPathStatusResolver pathStatusResolver;

		/// <summary>
		/// The path status checker.
		/// </summary>
		private readonly IPathStatusChecker pathStatusChecker;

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
		public IHttpTransferIssueBuilder CreateFromException(TransferPath path, Exception exception)
		{
			this.TransferIssue.Message = HttpErrorCodes.GetErrorMessage(exception);
			this.TransferIssue.Code = HttpErrorCodes.GetErrorCode(exception);

			// The retry decision depends only on the status resolved from the exception; the
			// message and code are taken from the exception separately.
			var status = this.pathStatusResolver.Resolve(exception);

			// The issue's path is set last, and the same builder is returned so further builder
			// calls can be chained.
			this.TransferIssue.IsRetryable = pathStatusChecker.IsRetrayable(status);
			this.TransferIssue.Path = path;
			return this;
		}
	}
}
