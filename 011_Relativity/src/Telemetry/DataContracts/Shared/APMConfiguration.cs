/*
 * Holds the MetricsRegulator whose patterns decide which buckets pass for APM.
 */
using Relativity.Services.DataContracts.DTOs.MetricsCollection;

namespace Relativity.Telemetry.DataContracts.Shared
{
	public class APMConfiguration
	{
		public MetricsRegulator APMWhitelist { get; set; }
	}
}
