/*
 * MetricRef holds the core fields every metric carries: bucket, workspace, client domain,
 * workflow, target, type and an untyped value. Both value constructors set the target to SUM. The
 * parameterless one leaves the target at APM.
 */
using System;
using Relativity.Services.DataContracts.DTOs.MetricsCollection;

namespace Relativity.Telemetry.DataContracts.Shared
{
	public class MetricRef
	{
		public MetricRef()
		{
		}

		public MetricRef(string bucket, Guid? workspaceGuid, string workflowID, MetricTypes metricType, object value)
		{
			this.Bucket = bucket;
			this.WorkspaceGuid = workspaceGuid;
			// The shorter overload has no client domain parameter and leaves it null.
			this.ClientDomainGuid = null;
			this.WorkflowID = workflowID;
			MetricType = metricType;
			MetricTarget = MetricTargets.SUM;
			Value = value;
		}

		public MetricRef(string bucket, Guid? workspaceGuid, Guid? clientDomainGuid, string workflowID, MetricTypes metricType, object value)
		{
			this.Bucket = bucket;
			this.WorkspaceGuid = workspaceGuid;
			this.ClientDomainGuid = clientDomainGuid;
			this.WorkflowID = workflowID;
			MetricType = metricType;
			MetricTarget = MetricTargets.SUM;
			Value = value;
		}

		public string Bucket { get; set; }

		public Guid? WorkspaceGuid { get; set; }
		
		public Guid? ClientDomainGuid { get; set; }

		public string WorkflowID { get; set; }

		public MetricTargets MetricTarget { get; set; }

		public MetricTypes MetricType { get; set; }

		/// <summary>
		/// The value is untyped. KCuraMetric.FromMetric treats a boxed long or double as numeric
		/// and handles anything else by bucket name.
		/// </summary>
		public object Value { get; set; }
	}
}
