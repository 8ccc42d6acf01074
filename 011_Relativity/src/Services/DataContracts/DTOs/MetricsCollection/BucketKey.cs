/*
 * BucketKey is an immutable value key built from a bucket name, workspace, client domain, workflow
 * and metric target. Its equality and hash use all five fields, so two metrics that match on them
 * fall into one group in a dictionary or set. ClientConfiguration is a plain holder for client
 * settings: flush timeout, batch size, the StatsD host and port, the config refresh interval, and
 * one MetricsRegulator each for SUM and APM.
 */
using System;

namespace Relativity.Services.DataContracts.DTOs.MetricsCollection
{
	public struct BucketKey
	{
		public readonly string Bucket;

		public readonly Guid? WorkspaceGuid;

		public readonly Guid? ClientDomainGuid;

		public readonly string WorkflowID;

		public readonly MetricTargets MetricTarget;

		public BucketKey(string bucket, Guid? workspaceGuid, string workflowID)
		{
			// A null bucket or workflow becomes an empty string, so Equals and GetHashCode can
			// call methods on these fields of any key made by a constructor.
			this.Bucket = bucket ?? string.Empty;
			this.WorkspaceGuid = workspaceGuid;
			this.ClientDomainGuid = null;
			this.WorkflowID = workflowID ?? string.Empty;
			// Both constructors fix the target at SUM. Keys built here can therefore differ only
			// in bucket, workspace, client domain and workflow.
			this.MetricTarget = MetricTargets.SUM;
		}

		public BucketKey(string bucket, Guid? workspaceGuid, Guid? clientDomainGuid, string workflowID)
		{
			this.Bucket = bucket ?? string.Empty;
			this.WorkspaceGuid = workspaceGuid;
			this.ClientDomainGuid = clientDomainGuid;
			this.WorkflowID = workflowID ?? string.Empty;
			this.MetricTarget = MetricTargets.SUM;
		}

		public override bool Equals(object obj)
		{
			// Boxed keys compare through the == operator, so Equals and == always agree.
			return obj is BucketKey && this == (BucketKey)obj;
		}

		public override int GetHashCode()
		{
			// The field hashes are XORed together. A null Guid? hashes to 0, so a missing
			// workspace or client domain adds nothing to the result.
			return this.Bucket.GetHashCode()
				^ this.WorkspaceGuid.GetHashCode()
				^ this.WorkflowID.GetHashCode()
				^ this.MetricTarget.GetHashCode()
				^ this.ClientDomainGuid.GetHashCode();
		}

		public static bool operator ==(BucketKey x, BucketKey y)
		{
			return
				x.Bucket.Equals(y.Bucket) &&
				x.WorkspaceGuid.Equals(y.WorkspaceGuid) &&
				x.WorkflowID.Equals(y.WorkflowID) &&
				x.MetricTarget.Equals(y.MetricTarget) &&
				x.ClientDomainGuid.Equals(y.ClientDomainGuid);
		}

		public static bool operator !=(BucketKey x, BucketKey y)
		{
			return !(x == y);
		}
	}

	public class ClientConfiguration
	{
		public int FlushTimeout { get; set; }

		public MetricsRegulator SUMRegulator { get; set; }

		public MetricsRegulator APMRegulator { get; set; }

		public int BatchSize { get; set; } 

		public string StatsDHostAddress { get; set; }

		public int StatsDPort { get; set; }

		public int ClientConfigUpdateInterval { get; set; }
	}
}
