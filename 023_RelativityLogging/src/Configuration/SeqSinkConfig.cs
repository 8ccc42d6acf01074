using System;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Additional polulated sink parameter (for log4net.config)
	/// </summary>
	[Serializable]
	public class SeqSinkConfig : PeriodicBatchingSinkConfig
	{
		/// <summary>
		/// log4net.config API Key sink parameter
		/// </summary>
		public const string ApiKeySinkParameterKey = "seq-sink-api-key";

		/// <summary>
		/// log4net.config Server URL sink parameter
		/// </summary>
		public const string ServerUrlSinkParameterKey = "seq-sink-server-url";

		/// <summary>
		/// Create an instance of new <see cref="SeqSinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		/// <param name="batchSizeLimit">The maximum number of events to post in a single batch.</param>
		/// <param name="waitPeriodSeconds">The time to wait between checking for event batches.</param>
		public SeqSinkConfig(string name, int batchSizeLimit, int waitPeriodSeconds) : base(name, batchSizeLimit, waitPeriodSeconds)
		{
		}
	}
}
