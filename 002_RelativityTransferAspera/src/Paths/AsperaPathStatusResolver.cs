using Aspera.Transfer;
using Relativity.Transfer.Paths;

namespace Relativity.Transfer.Aspera.Paths
{
	/// <summary>
	/// Maps a file's Aspera statistics to a path status, then passes it through the configuration's
	/// resolver, which has the final say (an error whose retry is off becomes fatal).
	/// </summary>
	internal class AsperaPathStatusResolver : IAsperaPathStatusResolver
	{
		private readonly ClientConfiguration configuration;

		private readonly IPathStatusResolver pathStatusResolver;

		public AsperaPathStatusResolver(ClientConfiguration configuration)
		{
			this.configuration = configuration;
			this.pathStatusResolver = new PathStatusResolver(configuration);
		}

		/// <inheritdoc />
		public TransferPathStatus Resolve(FileStats statistics)
		{
			if (statistics.state == FileState.Completed)
			{
				return TransferPathStatus.Successful;
			}

			// Outside the states of a file being transferred, the engine has kept the file at the target.
			if (!AsperaErrorStatistics.IsValid(statistics))
			{
				return TransferPathStatus.Skipped;
			}

			return this.pathStatusResolver.Resolve(this.ResolveBasedOnErrorCode(statistics));
		}

		/// <summary>
		/// Order matters: a full disk, a path too long or illegal characters fail every retry, whatever the code's class.
		/// </summary>
		private TransferPathStatus ResolveBasedOnErrorCode(FileStats statistics)
		{
			int error = statistics.errCode;
			if (AsperaErrorHelper.IsFileNotFoundErrorCode(error))
			{
				return TransferPathStatus.FileNotFound;
			}

			if (AsperaErrorHelper.GetIssueAttributes(error, statistics.errDescription ?? string.Empty, this.configuration).HasFlag(IssueAttributes.Permanent))
			{
				return TransferPathStatus.Fatal;
			}

			if (AsperaErrorHelper.IsFilePermissionsErrorCode(error))
			{
				return TransferPathStatus.PermissionsError;
			}

			if (AsperaErrorHelper.IsBadPathErrorCode(error))
			{
				return TransferPathStatus.BadPathError;
			}

			return error == AsperaErrorCodes.UserCancelError ? TransferPathStatus.Canceled : TransferPathStatus.Failed;
		}
	}
}
