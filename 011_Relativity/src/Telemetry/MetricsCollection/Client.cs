using System;

namespace Relativity.Telemetry.MetricsCollection
{
	/// <summary>
	/// The global access point to the metrics collector.
	/// </summary>
	public static class Client
	{
		/// <summary>
		/// Settable by Core so customers have the opportunity to set it up in their own way.
		/// </summary>
		public static Lazy<IMetricsCollector> LazyMetricsClient { get; set; }

		/// <summary>
		/// Accessed by customers to gain access to the metrics client.
		/// </summary>
		public static IMetricsCollector MetricsClient
		{
			get
			{
				IMetricsCollector client = null;

				try
				{
					// An unset LazyMetricsClient throws here, as does a failing factory; both give
					// a fresh no-op collector on each access.
					client = LazyMetricsClient.Value;
				}
				catch (Exception)
				{
					client = new NullMetricsCollector();
				}

				return client;
			}
		}
	}
}
