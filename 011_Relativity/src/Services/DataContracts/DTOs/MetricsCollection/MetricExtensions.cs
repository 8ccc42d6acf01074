/*
 * Builds a metric's BucketKey. The key's target is SUM whatever the metric's own MetricTarget is.
 */
namespace Relativity.Services.DataContracts.DTOs.MetricsCollection
{
	public static class MetricExtensions
	{
		public static BucketKey GetBucketKey(this Metric metric)
		{
			return new BucketKey(metric.Bucket, metric.WorkspaceGuid, metric.ClientDomainGuid, metric.WorkflowID);
		}
	}
}
