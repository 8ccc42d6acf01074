using System;
using Relativity.Transfer.FileShare.Paths;
using Relativity.Transfer.Issues;
using Relativity.Transfer.Paths;

namespace Relativity.Transfer.FileShare.Issues
{
	/// <summary>
	/// The file share transfer issue builder: the message comes from <see cref="FileshareErrorHelper"/>,
	/// and the issue is retryable when the status resolved from the exception is.
	/// </summary>
	internal class FileshareTransferIssueBuilder : TransferIssueBuilder, IFileshareTransferIssueBuilder
	{
		/// <summary>
		/// The path status checker.
		/// </summary>
		private readonly IPathStatusChecker pathStatusChecker;

		/// <summary>
		/// The file share path status resolver.
		/// </summary>
		private readonly IFilesharePathStatusResolver pathStatusResolver;

		public FileshareTransferIssueBuilder(IPathStatusChecker pathStatusChecker, IFilesharePathStatusResolver pathStatusResolver)
		{
			this.pathStatusChecker = pathStatusChecker ?? throw new ArgumentNullException(nameof(pathStatusChecker));
			this.pathStatusResolver = pathStatusResolver ?? throw new ArgumentNullException(nameof(pathStatusResolver));
		}

		/// <inheritdoc />
		public IFileshareTransferIssueBuilder CreateFromErrorMessage(string errorMessage)
		{
			this.TransferIssue.Message = errorMessage;
			return this;
		}

		/// <inheritdoc />
		public IFileshareTransferIssueBuilder CreateFromException(TransferPath path, Exception exception)
		{
			if (exception == null)
			{
				throw new ArgumentNullException(nameof(exception));
			}

			this.TransferIssue.Message = path != null ? FileshareErrorHelper.GetErrorMessage(path, exception) : FileshareErrorHelper.GetErrorMessage(exception);
			this.TransferIssue.Code = exception.HResult;
			this.TransferIssue.IsRetryable = this.pathStatusChecker.IsRetrayable(this.pathStatusResolver.Resolve(exception));
			this.TransferIssue.Path = path;
			return this;
		}
	}
}
