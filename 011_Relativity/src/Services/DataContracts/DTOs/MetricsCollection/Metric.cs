/*
 * Metric adds a per-instance ID, a numeric MetricID and a timestamp to the inherited MetricRef
 * fields. Its value constructors set the inherited fields the same way MetricRef's do, with the
 * target fixed at SUM.
 */
using System;
using Relativity.Telemetry.DataContracts.Shared;

namespace Relativity.Services.DataContracts.DTOs.MetricsCollection
{
	public class Metric : MetricRef
	{
		/// <summary>
		/// Each new instance gets a fresh GUID, including one built through the parameterless
		/// constructor.
		/// </summary>
		public Guid ID { get; set; } = Guid.NewGuid();

		public ulong MetricID { get; set; }

		public DateTimeOffset Timestamp { get; set; }

		/// <summary>
		/// This constructor sets no fields, so MetricTarget keeps the enum default APM, which has
		/// value 0, and not SUM.
		/// </summary>
		public Metric()
		{
		}

		public Metric(DateTimeOffset timestamp, string bucket, Guid? workspaceGuid, string workflowID, MetricTypes types, object value)
		{
			this.Timestamp = timestamp;
			this.Bucket = bucket;
			this.WorkspaceGuid = workspaceGuid;
			// This overload has no client domain parameter, so ClientDomainGuid is left null.
			this.ClientDomainGuid = null;
			this.WorkflowID = workflowID;
			this.MetricType = types;
			this.MetricTarget = MetricTargets.SUM;
			this.Value = value;
		}

		public Metric(DateTimeOffset timestamp, string bucket, Guid? workspaceGuid, Guid? clientDomainGuid, string workflowID, MetricTypes types, object value)
		{
			this.Timestamp = timestamp;
			this.Bucket = bucket;
			this.WorkspaceGuid = workspaceGuid;
			this.ClientDomainGuid = clientDomainGuid;
			this.WorkflowID = workflowID;
			this.MetricType = types;
			this.MetricTarget = MetricTargets.SUM;
			this.Value = value;
		}
	}
}
