/*
 * Holds lowercase, hyphen-separated string keys for transfer request settings. Most keys share a
 * name with an ITransferRequest property, while RetryWaitTimeSeconds has no property of that name
 * there.
 */
namespace Relativity.Transfer
{
	/// <summary>
	/// Defines the config for transfer request.
	/// </summary>
	internal static class TransferRequestConfigurationKeys
	{
		public const string Application = "application";

		public const string ClientRequestId = "client-request-id";

		public const string Direction = "direction";

		public const string JobId = "job-id";

		public const string Name = "name";

		public const string RemotePathsInUncFormat = "remote-paths-in-unc-format";

		public const string RetryWaitTimeSeconds = "retry-wait-time-seconds";

		public const string SubmitApmMetrics = "submit-apm-metrics";

		public const string TargetPath = "target-path";
	}
}
