/*
 * Turns a Metric into a flat KCuraMetric record stamped with an instance name and account. The
 * value goes into one of three slots: a numeric slot, an object slot filled by the supplied
 * IDeserializer for three known billing buckets, or a text slot for everything else.
 */
using System;
using Relativity.Telemetry.DataContracts.Shared;

namespace Relativity.Services.DataContracts.DTOs.MetricsCollection
{
	public class KCuraMetric
	{
		/// <summary>
		/// These bucket names pick the type the deserializer builds. They are compared exactly and
		/// with case, as switch does with strings.
		/// </summary>
		const string _WORKSPACE_BILLING = "Billing.Workspace.Billing";
		const string _BILLING_CASESTATISTICS_WORKSPACE = "Billing.CaseStatistics.Workspace";
		const string _BILLING_CASESTATISTICS_USER = "Billing.CaseStatistics.User";

		public Guid ID { get; set; }

		public DateTime LocalTimestamp { get; set; }

		public string Bucket { get; set; }

		public Guid? WorkspaceGuid { get; set; }
		
		public Guid? ClientDomainGuid { get; set; }

		public string WorkflowID { get; set; }

		public object ValueAsNumeric { get; set; }

		public object ValueAsObject { get; set; }

		public string ValueAsText { get; set; }

		public string InstanceName { get; set; }

		public string Account { get; set; }

		public static KCuraMetric FromMetric(Metric metric, string instanceName, string account, IDeserializer deserializer)
		{
			// Defaults: ValueAsText is empty, ValueAsNumeric is a boxed int 0, and ValueAsObject
			// is null. LocalTimestamp takes the offset's clock time and drops the offset.
			KCuraMetric kcMetric = new KCuraMetric()
				{ 
					ID = metric.ID, 
					LocalTimestamp = metric.Timestamp.DateTime, 
					Bucket = metric.Bucket, 
					WorkspaceGuid = metric.WorkspaceGuid,
					ClientDomainGuid = metric.ClientDomainGuid,
					WorkflowID = metric.WorkflowID,
					ValueAsText = string.Empty,
					ValueAsNumeric = 0,
					InstanceName = instanceName,
					Account = account
				};
					
			if (metric.Value != null)
			{
				// Only a boxed long or double counts as numeric. A boxed int 5 in bucket "X" skips
				// this branch and becomes ValueAsText "5".
				if (metric.Value is long || metric.Value is double)
				{
					kcMetric.ValueAsNumeric = metric.Value;
				}
				else
				{
					switch (metric.Bucket)
					{
						case _WORKSPACE_BILLING:
							kcMetric.ValueAsObject = deserializer.Deserialize<WorkspaceBillingMetrics>(metric.Value);
							break;

						case _BILLING_CASESTATISTICS_WORKSPACE:
							kcMetric.ValueAsObject = deserializer.Deserialize<WorkspaceMetricList>(metric.Value);
							break;

						case _BILLING_CASESTATISTICS_USER:
							kcMetric.ValueAsObject = deserializer.Deserialize<UserMetricList>(metric.Value);
							break;

						default:
							// The value is kept as text, and then the source metric's own Value is
							// overwritten with an empty string. The caller's object is changed.
							kcMetric.ValueAsText = metric.Value.ToString();
							metric.Value = string.Empty;
							break;
					}
				}
			}

			return kcMetric;
		}
	}
}
