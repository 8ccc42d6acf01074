/*
 * Declares a disposable contract for recording metrics. Nearly every member takes a bucket string,
 * a workspace Guid and a value, with overloads that add a clientDomainGuid, a workflowID string,
 * or both. A duration can be logged directly, or through StartTimer, which returns a string,
 * followed by EndTimer or CancelTimer, which take only a string.
 */
using System;

namespace Relativity.Telemetry.MetricsCollection
{
	public interface IMetricsCollector : IDisposable
	{
		/// <summary>
		/// Being a settable Func&lt;bool&gt; rather than a bool, it yields its answer only when
		/// invoked, so the result can differ from one call to the next.
		/// </summary>
		Func<bool> EnableWhiteList { get; set; }
		/// <summary>
		/// Each Log family uses the same four shapes: the base form, then with workflowID, with
		/// clientDomainGuid, and with both, where clientDomainGuid always comes before workflowID.
		/// </summary>
		void LogCount(string bucket, Guid workspaceGuid, long count);

		void LogCount(string bucket, Guid workspaceGuid, string workflowID, long count);

		void LogCount(string bucket, Guid workspaceGuid, Guid clientDomainGuid, long count);

		void LogCount(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, long count);

		void LogGauge(string bucket, Guid workspaceGuid, long value);

		void LogGauge(string bucket, Guid workspaceGuid, string workflowID, long value);

		void LogGauge(string bucket, Guid workspaceGuid, Guid clientDomainGuid, long value);

		void LogGauge(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, long value);

		void LogTimer(string bucket, Guid workspaceGuid, long milliseconds);

		void LogTimer(string bucket, Guid workspaceGuid, string workflowID, long milliseconds);

		/// <summary>
		/// Since long and double overloads both exist, an integer argument such as 250 binds to the
		/// long form and 250.5 binds to the double form.
		/// </summary>
		void LogTimer(string bucket, Guid workspaceGuid, double milliseconds);

		void LogTimer(string bucket, Guid workspaceGuid, string workflowID, double milliseconds);

		void LogTimer(string bucket, Guid workspaceGuid, Guid clientDomainGuid, long milliseconds);

		void LogTimer(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, long milliseconds);

		void LogTimer(string bucket, Guid workspaceGuid, Guid clientDomainGuid, double milliseconds);

		void LogTimer(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, double milliseconds);

		void LogPointInTimeString(string bucket, Guid workspaceGuid, string value);

		void LogPointInTimeString(string bucket, Guid workspaceGuid, string workflowID, string value);

		void LogPointInTimeString(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string value);

		void LogPointInTimeString(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, string value);

		void LogPointInTimeLong(string bucket, Guid workspaceGuid, long value);

		void LogPointInTimeLong(string bucket, Guid workspaceGuid, string workflowID, long value);

		void LogPointInTimeLong(string bucket, Guid workspaceGuid, Guid clientDomainGuid, long value);

		void LogPointInTimeLong(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, long value);

		void LogPointInTimeDouble(string bucket, Guid workspaceGuid, double value);

		void LogPointInTimeDouble(string bucket, Guid workspaceGuid, string workflowID, double value);

		void LogPointInTimeDouble(string bucket, Guid workspaceGuid, Guid clientDomainGuid, double value);

		void LogPointInTimeDouble(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID, double value);

		/// <summary>
		/// Unlike the Log families, both StartTimer overloads require a workflowID.
		/// </summary>
		string StartTimer(string bucket, Guid workspaceGuid, string workflowID);

		string StartTimer(string bucket, Guid workspaceGuid, Guid clientDomainGuid, string workflowID);

		void EndTimer(string metricID);
		void CancelTimer(string metricID);

		/// <summary>
		/// The only member that takes a bucket but no workspace Guid, and it returns the same
		/// string type that EndTimer and CancelTimer accept.
		/// </summary>
		string CreateMetricIdentifier(string bucket, string workflowID);
	}
}
