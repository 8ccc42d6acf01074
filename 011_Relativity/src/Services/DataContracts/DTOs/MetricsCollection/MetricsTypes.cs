/*
 * Targets and kinds for metrics. APM is the first member and has value 0, so an unset target reads
 * as APM.
 */
namespace Relativity.Services.DataContracts.DTOs.MetricsCollection
{
	public enum MetricTargets
	{
		APM, SUM, APMandSUM
	}

	public enum MetricTypes
	{
		Counter, Gauge, Timer, PointInTimeLong, PointInTimeString, PointInTimeDouble
	}
}
