/*
 * Maps a transfer path status to Fatal when the configuration turns off retries for that error
 * kind, and otherwise returns it unchanged.
 */
namespace Relativity.Transfer.Paths
{
	internal class PathStatusResolver : IPathStatusResolver
	{
		private readonly ClientConfiguration configuration;

		public PathStatusResolver(ClientConfiguration configuration)
		{
			this.configuration = configuration;
		}

		public TransferPathStatus Resolve(TransferPathStatus pathStatus)
		{
			if (pathStatus == TransferPathStatus.PermissionsError && !configuration.PermissionErrorsRetry)
			{
				return TransferPathStatus.Fatal;
			}

			// With retries off, FileNotFound stays as it is only if those errors are disabled;
			// otherwise it becomes Fatal like the other non-retried errors.
			if (pathStatus == TransferPathStatus.FileNotFound && !configuration.FileNotFoundErrorsRetry)
			{
				if (configuration.FileNotFoundErrorsDisabled)
				{
					return pathStatus;
				}

				return TransferPathStatus.Fatal;
			}

			if (pathStatus == TransferPathStatus.BadPathError && !configuration.BadPathErrorsRetry)
			{
				return TransferPathStatus.Fatal;
			}

			return pathStatus;
		}
	}
}
