/*
 * Implements IMetricsCollector as a no-op. Every logging, timer and dispose method returns at once
 * without storing or sending anything, and each method that returns an identifier returns an empty
 * string. Client.MetricsClient hands out an instance of this class when creating the configured
 * client throws, so callers can log without checking for a collector.
 */
using System;
using System.Collections.Concurrent;

namespace Relativity.Telemetry.MetricsCollection
{
	public class NullMetricsCollector : IMetricsCollector, IDisposable
	{
		public Func<bool> EnableWhiteList { get; set; }									

		/// <summary>
		/// There is nothing to release, so Dispose can be called any number of times.
		/// </summary>
		public void Dispose()
		{
		}

		/// <summary>
		/// The counter methods come in four overloads: workspace only, with a workflow, with a
		/// client domain, and with both. Each one discards its arguments.
		/// </summary>
		public void LogCount(string bucket, Guid workspaceGuid, long count)
		{
		}

		public void LogCount(string bucket, Guid workspaceGuid, string workflowID, long count)
		{
		}

		public void LogCount(string bucket, Guid workspaceGuid, Guid clientDomainGuid, long count)
		{
		}

		public void LogCount(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, long count)
		{
		}

		/// <summary>
		/// The gauge overloads follow the same four shapes and record nothing.
		/// </summary>
		public void LogGauge(string bucket, Guid workspaceGuid, long value)
		{
		}

		public void LogGauge(string bucket, Guid workspaceGuid, string workflowID, long value)
		{
		}

		public void LogGauge(string bucket, Guid workspaceGuid, Guid clientDomainGuid, long value)
		{
		}

		public void LogGauge(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, long value)
		{
		}

		/// <summary>
		/// Timers accept both long and double milliseconds in every overload shape. All of them are
		/// ignored.
		/// </summary>
		public void LogTimer(string bucket, Guid workspaceGuid, long milliseconds)
		{
		}

		public void LogTimer(string bucket, Guid workspaceGuid, string workflowID, long milliseconds)
		{
		}

		public void LogTimer(string bucket, Guid workspaceGuid, double milliseconds)
		{
		}

		public void LogTimer(string bucket, Guid workspaceGuid, string workflowID, double milliseconds)
		{
		}

		public void LogTimer(string bucket, Guid workspaceGuid, Guid clientDomainGuid, long milliseconds)
		{
		}

		public void LogTimer(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, long milliseconds)
		{
		}

		public void LogTimer(string bucket, Guid workspaceGuid, Guid clientDomainGuid, double milliseconds)
		{
		}

		public void LogTimer(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, double milliseconds)
		{
		}

		/// <summary>
		/// Point-in-time string values are dropped, whatever the bucket or value.
		/// </summary>
		public void LogPointInTimeString(string bucket, Guid workspaceGuid, string value)
		{
		}

		public void LogPointInTimeString(string bucket, Guid workspaceGuid, string workflowID, string value)
		{
		}

		public void LogPointInTimeString(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string value)
		{
		}

		public void LogPointInTimeString(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, string value)
		{
		}

		/// <summary>
		/// Point-in-time long values are dropped in all four overloads.
		/// </summary>
		public void LogPointInTimeLong(string bucket, Guid workspaceGuid, long value)
		{
		}

		public void LogPointInTimeLong(string bucket, Guid workspaceGuid, string workflowID, long value)
		{
		}

		public void LogPointInTimeLong(string bucket, Guid workspaceGuid, Guid clientDomainGuid, long value)
		{
		}

		public void LogPointInTimeLong(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, long value)
		{
		}

		/// <summary>
		/// Point-in-time double values are dropped in all four overloads.
		/// </summary>
		public void LogPointInTimeDouble(string bucket, Guid workspaceGuid, double value)
		{
		}

		public void LogPointInTimeDouble(string bucket, Guid workspaceGuid, string workflowID, double value)
		{
		}

		public void LogPointInTimeDouble(string bucket, Guid workspaceGuid, Guid clientDomainGuid, double value)
		{
		}

		public void LogPointInTimeDouble(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, double value)
		{
		}

		/// <summary>
		/// StartTimer returns an empty string as its timer ID, so no timer is ever started.
		/// </summary>
		public string StartTimer(string bucket, Guid workspaceGuid, string workflowID)
		{
			return string.Empty;
		}

		public string StartTimer(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID)
		{
			return string.Empty;
		}

		/// <summary>
		/// Ending a timer does nothing, for any ID, including the empty one from StartTimer.
		/// </summary>
		public void EndTimer(string metricID)
		{
		}

		/// <summary>
		/// Cancelling a timer does nothing, for any ID.
		/// </summary>
		public void CancelTimer(string metricID)
		{
		}

		/// <summary>
		/// No identifier is built. The result is an empty string for any bucket and workflow.
		/// </summary>
		public string CreateMetricIdentifier(string bucket, string workflowID)
		{
			return string.Empty;
		}
	}
}
