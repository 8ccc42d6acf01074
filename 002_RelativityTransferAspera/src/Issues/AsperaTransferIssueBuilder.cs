using System;
using Aspera.Transfer;
using Relativity.Transfer.Aspera.Paths;
using Relativity.Transfer.Issues;
using Relativity.Transfer.Paths;

namespace Relativity.Transfer.Aspera.Issues
{
	/// <summary>
	/// The Aspera transfer issue builder: the code and message come from the engine's statistics, and the issue is
	/// retryable when the session is not fatal, or when the status resolved from the file's statistics is retryable.
	/// </summary>
	internal class AsperaTransferIssueBuilder : TransferIssueBuilder, IAsperaTransferIssueBuilder
	{
		/// <summary>
		/// The path status checker.
		/// </summary>
		private readonly IPathStatusChecker pathStatusChecker;

		/// <summary>
		/// The Aspera path status resolver.
		/// </summary>
		private readonly IAsperaPathStatusResolver pathStatusResolver;

		public AsperaTransferIssueBuilder(IPathStatusChecker pathStatusChecker, IAsperaPathStatusResolver pathStatusResolver)
		{
			this.pathStatusChecker = pathStatusChecker;
			this.pathStatusResolver = pathStatusResolver;
		}

		/// <inheritdoc />
		public ITransferIssueBuilder CreateFromStatistics(SessionStats statistics)
		{
			if (statistics == null)
			{
				throw new ArgumentNullException(nameof(statistics));
			}

			if (statistics.ErrorCode != AsperaErrorCodes.NoError)
			{
				this.TransferIssue.Code = statistics.ErrorCode;
				this.TransferIssue.Message = AsperaErrorHelper.GetDisplayErrorMessage(statistics);
				this.TransferIssue.IsRetryable = !AsperaErrorStatistics.IsFatal(statistics);
			}

			return this;
		}

		/// <inheritdoc />
		public ITransferIssueBuilder CreateFromStatistics(FileStats statistics)
		{
			if (statistics == null)
			{
				throw new ArgumentNullException(nameof(statistics));
			}

			if (statistics.errCode != AsperaErrorCodes.NoError)
			{
				this.TransferIssue.Code = statistics.errCode;
				this.TransferIssue.Message = AsperaErrorHelper.GetErrorMessage(statistics.errCode, statistics.errDescription);
				this.TransferIssue.IsRetryable = this.pathStatusChecker.IsRetrayable(this.pathStatusResolver.Resolve(statistics));
			}

			return this;
		}
	}
}
