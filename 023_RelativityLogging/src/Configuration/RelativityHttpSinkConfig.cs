using System;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Additional polulated sink parameter (for log4net.config)
	/// </summary>
	[Serializable]
	public class RelativityHttpSinkConfig : PeriodicBatchingSinkConfig
	{
		/// <summary>
		/// log4net.config instance url sink parameter
		/// </summary>
		public const string InstanceUrlSinkParameterKey = "relativity-http-sink-instance-url";

		/// <summary>
		/// log4net.config credential sink parameter
		/// </summary>
		public const string CredentialSinkParameterKey = "relativity-http-sink-credential";

		/// <summary>
		/// Create an instance of new <see cref="RelativityHttpSinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		/// <param name="batchSizeLimit">The maximum number of events to post in a single batch.</param>
		/// <param name="waitPeriodSeconds">The time to wait between checking for event batches.</param>
		public RelativityHttpSinkConfig(string name, int batchSizeLimit, int waitPeriodSeconds) : base(name, batchSizeLimit, waitPeriodSeconds)
		{
		}
	}
}
