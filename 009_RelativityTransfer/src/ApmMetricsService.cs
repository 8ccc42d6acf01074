/*
 * Turns a finished transfer result into one telemetry record and posts it as an APM count to the
 * Relativity instance's REST metrics endpoint. SubmitTransferResultMetricsAsync first resolves the
 * workspace GUID from the memory cache or the workspace service. It then picks the last statistic,
 * an application name and an optional Aspera credential. It flattens these, together with
 * configuration and process and OS facts, into ApmMetric.CustomData and submits the record with a
 * count of 1. The count and timer submissions each build a new RestClient per call and hand it a
 * backoff delegate of 2^attempt seconds.
 */
using System;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.Dto;
namespace Relativity.Transfer
{
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using System.Diagnostics.Contracts;
	using System.Globalization;
	using System.Net;
	using System.Runtime.CompilerServices;
	using Polly;
	using Relativity.Transfer.Resources;
	/// <summary>
	/// Provides the ability to submit APM metrics to a Relativity instance.
	/// </summary>
	internal class ApmMetricsService : RestServiceBase, IApmMetricsService
	{
		/// <summary>
		/// Reported as both the credential name and the Aspera host when the result's configuration
		/// has no credential.
		/// </summary>
		private const string DefaultEmptyValue = "N/A";
		/// <summary>
		/// Caps each per-attempt series at three keys, suffixed _0 to _2, so a long retry history
		/// cannot grow the record without bound.
		/// </summary>
		private const int MaxTotalsPerAttemptToLog = 3;
		/// <summary>
		/// Initializes a new instance of the <see cref="ApmMetricsService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity instance information.</param>
		/// <param name="configuration">The client configuration values.</param>
		/// <param name="log">The logger.</param>
		public ApmMetricsService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
			: base(connectionInfo, configuration, log)
		{
		}
		/// <summary>
		/// Submits the transfer result (statistics) asynchronously.
		/// </summary>
		/// <param name="result">The transfer result to submit.</param>
		/// <param name="token">The token used to notify that the request was cancelled.</param>
		/// <returns>The status of the asynchronous operation.</returns>
		public async Task SubmitTransferResultMetricsAsync(ITransferResult result, CancellationToken token)
		{
			if (result == null)
			{
				throw new ArgumentNullException(nameof(result));
			}
			// Cannot fail the submission: every error in the lookup, including cancellation, comes
			// back as Guid.Empty.
			var workspaceGuid = await this.GetWorkspaceGuidAsync(token).ConfigureAwait(false);
			// An empty statistics list is replaced by a zeroed placeholder, which avoids the
			// exception Last() would throw on an empty sequence.
			var lastStatistic = CreateTransferStatistics(result, this.Log);
			var application = CreateApplication(result);
			// The credential constructor validates the credential's URL, user name, password and
			// type, so an incomplete credential throws here and nothing is submitted.
			var asperaCredential = CreateAsperaCredential(result);
			var metric = CreateApmMetric(result, lastStatistic, application, asperaCredential, workspaceGuid);
			// A count of 1 means one record per transfer result. The task is awaited, so a failed
			// post surfaces to the caller.
			await this.SubmitCountAsync(metric, 1L).ConfigureAwait(false);
		}
		private static AsperaCredential CreateAsperaCredential(ITransferResult result)
		{
			// Stays null when no credential is configured; CreateApmMetric then reports the N/A
			// default for name and host.
			AsperaCredential asperaCredential = null;
			if (result.Configuration.Credential != null)
			{
				asperaCredential = new AsperaCredential(result.Configuration.Credential);
			}
			return asperaCredential;
		}
		private static string CreateApplication(ITransferResult result)
		{
			// Fallback order is request Application, then request Name, then the global
			// application name, then "transfer-api". For example, Application "" and Name "Import"
			// gives "Import".
			string application = result.Request.Application;
			if (string.IsNullOrEmpty(application))
			{
				application = result.Request.Name;
			}
			if (string.IsNullOrEmpty(application))
			{
				application = GlobalSettings.Instance.ApplicationName;
			}
			if (string.IsNullOrEmpty(application))
			{
				application = "transfer-api";
			}
			return application;
		}
		private static ITransferStatistics CreateTransferStatistics(ITransferResult result, ITransferLog log)
		{
			ITransferStatistics lastStatistic;
			// When the list is empty, a warning is logged only if a logger was supplied, but the
			// placeholder is built either way.
			if (result.Statistics.Count == 0)
			{
				if (log != null)
				{
					log.LogWarning("Statistics List in submitted transfer result is empty");
				}
				// The error message marks the record as carrying no real statistics, while the
				// byte, file and rate fields read as zero.
				lastStatistic = new TransferStatistics(result.Request)
				{
					JobErrorMessage = "Statistics List in submitted transfer result is empty",
					JobErrorCode = 0,
					TotalRequestBytes = 0L,
					TotalRequestFiles = 0L,
					TransferRateMbps = 0d
				};
			}
			else
			{
				// The final entry supplies the job error code and message, the requested totals
				// and the weighted rate.
				lastStatistic = result.Statistics.Last();
			}
			return lastStatistic;
		}
		/// <summary>
		/// Creates the Relativity instance APM metric object.
		/// </summary>
		/// <param name="result">The transfer result to retrieve the metrics from.</param>
		/// <param name="lastStatistic">The last statistic from the current transfer result.</param>
		/// <param name="application">The name of the application that performed the transfer.</param>
		/// <param name="asperaCredential">Metrics related to the Aspera credential to log.</param>
		/// <param name="workspaceGuid">The unique identifier for the Relativity workspace.</param>
		/// <returns>The mapped APM transfer endpoint metric.</returns>
		public static ApmMetric CreateApmMetric(ITransferResult result, ITransferStatistics lastStatistic, string application, AsperaCredential asperaCredential, Guid workspaceGuid)
		{
			// Values go in through Dictionary.Add, so any key added twice throws
			// ArgumentException; every key below must stay distinct.
			ApmMetric data = new ApmMetric
			{
				Name = "Relativity.DataTransfer.TransferJobResult"
			};
			data.CustomData.Add("Application", application);
			data.CustomData.Add("AverageTransferRateMbps", result.TransferRateMbps);
			data.CustomData.Add("BatchNumber", result.Request.BatchNumber);
			data.CustomData.Add("Client", result.Configuration.Client.ToString());
			data.CustomData.Add("ClientRequestId", result.Request.ClientRequestId);
			data.CustomData.Add("ConfigurationBadPathErrorsRetry", result.Configuration.BadPathErrorsRetry);
			data.CustomData.Add("ConfigurationCredential", GetAsperaCredentialName(asperaCredential));
			data.CustomData.Add("AsperaHost", GetAsperaCredentialHost(asperaCredential));
			data.CustomData.Add("ConfigurationFileNotFoundErrorsRetry", result.Configuration.FileNotFoundErrorsRetry);
			data.CustomData.Add("ConfigurationFileTransferHint", result.Configuration.FileTransferHint.ToString());
			data.CustomData.Add("ConfigurationMinDataRateMbps", result.Configuration.MinDataRateMbps);
			data.CustomData.Add("ConfigurationMaxJobParallelism", result.Configuration.MaxJobParallelism);
			data.CustomData.Add("ConfigurationMaxJobRetryAttempts", result.Configuration.MaxJobRetryAttempts);
			data.CustomData.Add("ConfigurationOverwriteFiles", result.Configuration.OverwriteFiles);
			// Reads the raw configuration entry when present; otherwise it records "Not
			// configured" rather than omitting the key.
			data.CustomData.Add("ConfigurationOverwritePolicy", (result.Configuration.ContainsKey("aspera-overwrite-policy") ? result.Configuration["aspera-overwrite-policy"] : "Not configured"));
			data.CustomData.Add("ConfigurationPermissionErrorsRetry", result.Configuration.PermissionErrorsRetry);
			data.CustomData.Add("ConfigurationPreserveDates", result.Configuration.PreserveDates);
			// Taken from the process-wide global settings, not from the result's own
			// configuration.
			data.CustomData.Add("ConfigurationSkipTooLongPaths", GlobalSettings.Instance.SkipTooLongPaths);
			data.CustomData.Add("ConfigurationTargetDataRateMbps", result.Configuration.TargetDataRateMbps);
			data.CustomData.Add("ConfigurationTransferEmptyDirectories", result.Configuration.TransferEmptyDirectories);
			data.CustomData.Add("ConfigurationFileNotFoundErrorsDisabled", result.Configuration.FileNotFoundErrorsDisabled);
			data.CustomData.Add("ConfigurationUseWebApiToggle", result.Configuration.UseLegacyWebApi);
			data.CustomData.Add("Direction", result.Request.Direction.ToString());
			// Elapsed is stored as a TimeSpan and, on the next line, as plain seconds for
			// consumers that need a number.
			data.CustomData.Add("Elapsed", result.Elapsed);
			data.CustomData.Add("ElapsedSeconds", result.Elapsed.TotalSeconds);
			data.CustomData.Add("EndTime", result.EndTime);
			data.CustomData.Add("JobId", result.Request.JobId);
			data.CustomData.Add("JobErrorCode", lastStatistic.JobErrorCode);
			data.CustomData.Add("JobErrorMessage", lastStatistic.JobErrorMessage);
			data.CustomData.Add("JobLatestIssues", TransferReportBuilder.GetLatestTransferIssues(result, 1));
			data.CustomData.Add("JobUniqueIssues", TransferReportBuilder.GetUniqueTransferIssues(result, 1));
			data.CustomData.Add("JobMinDataRateMbps", result.MinDataRateMbps);
			data.CustomData.Add("JobTargetDataRateMbps", result.TargetDataRateMbps);
			data.CustomData.Add("OperatingSystem", Environment.OSVersion.ToString());
			data.CustomData.Add("OperatingSystemVersion", Environment.OSVersion.Version.ToString());
			data.CustomData.Add("OperatingSystem64Bit", Environment.Is64BitOperatingSystem);
			data.CustomData.Add("Process64Bit", Environment.Is64BitProcess);
			data.CustomData.Add("ProcessorCount", Environment.ProcessorCount);
			data.CustomData.Add("RetryAttempts", result.RetryCount);
			data.CustomData.Add("StartTime", result.StartTime);
			data.CustomData.Add("Status", result.Status.ToString());
			data.CustomData.Add("TargetPath", result.Request.TargetPath);
			data.CustomData.Add("TotalBadPathErrors", result.TotalBadPathErrors);
			data.CustomData.Add("TotalBatchCount", result.Request.TotalBatchCount);
			data.CustomData.Add("TotalSkippedFiles", result.TotalSkippedFiles);
			data.CustomData.Add("TotalFailedFiles", result.TotalFailedFiles);
			data.CustomData.Add("TotalFatalErrors", result.TotalFatalErrors);
			data.CustomData.Add("TotalFilePermissionErrors", result.TotalFilePermissionErrors);
			data.CustomData.Add("TotalFilesNotFound", result.TotalFilesNotFound);
			data.CustomData.Add("TotalRequestBytes", lastStatistic.TotalRequestBytes);
			data.CustomData.Add("TotalRequestFiles", lastStatistic.TotalRequestFiles);
			data.CustomData.Add("TotalTransferredBytes", result.TotalTransferredBytes);
			data.CustomData.Add("TotalTransferredFiles", result.TotalTransferredFiles);
			// Unlike AverageTransferRateMbps, which comes from the result, this rate comes from
			// the last statistic. It is 0 when the placeholder was used.
			data.CustomData.Add("WeightedTransferRateMbps", lastStatistic.TransferRateMbps);
			data.CustomData.Add("WorkspaceGuid", workspaceGuid);
			data.CustomData.Add("Attempts", result.Attempts);
			// With five attempts recorded the keys are _0, _1 and _2; with two, only _0 and _1.
			// The file and byte lists are bounded independently of each other.
			for (int i = 0; i < Math.Min(result.TotalRequestedFilesPerAttempt.Count, MaxTotalsPerAttemptToLog); i++)
			{
				// The index suffix keeps the keys unique, which Dictionary.Add requires.
				data.CustomData.Add($"TotalRequestFilesPerAttempt_{i}", result.TotalRequestedFilesPerAttempt[i]);
			}
			for (int i = 0; i < Math.Min(result.TotalRequestedBytesPerAttempt.Count, MaxTotalsPerAttemptToLog); i++)
			{
				data.CustomData.Add($"TotalRequestBytesPerAttempt_{i}", result.TotalRequestedBytesPerAttempt[i]);
			}
			return data;
		}
		private static string GetAsperaCredentialHost(AsperaCredential asperaCredential)
		{
			// Host.ToString() is used so the value is a string in both branches.
			return asperaCredential != null ? asperaCredential.Host.ToString() : DefaultEmptyValue;
		}
		private static string GetAsperaCredentialName(AsperaCredential asperaCredential)
		{
			return asperaCredential != null ? asperaCredential.Name : DefaultEmptyValue;
		}
		/// <summary>
		/// Submits the APM metric count asynchronously to the specified Relativity instance.
		/// </summary>
		/// <param name="metric">The metric name and group to submit.</param>
		/// <param name="count">The metric count.</param>
		/// <returns>The status of the asynchronous operation.</returns>
		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "The cleanup / dispose will occur in other non-static methods in the class.")]
		public Task SubmitCountAsync(ApmMetric metric, long count)
		{
			// Rejected before any client is built or any payload is serialized.
			if (metric == null)
			{
				throw new ArgumentNullException(nameof(metric));
			}
			this.Log.LogDebug("Preparing to submit the '{Name}' metric - Count = {Count} to the '{Host}' Relativity instance.", metric.Name, count, this.ConnectionInfo.Host);
			// Built for each call from the service's connection info, timeout and retry limit.
			var client = new RestClient(new HttpConnectionInfo(this.ConnectionInfo), this.Log, this.TimeoutSeconds, this.MaxRetryAttempts);
			// The payload wraps the name and custom data in an ApmMetricDto next to the count, as
			// the properties metric and count.
			var serialized = SerializationHelper.SerializeToJson(new { metric = new ApmMetricDto(metric.Name, metric.CustomData), count });
			// Backoff doubles per attempt: attempt 1 waits 2 s, 2 waits 4 s, 3 waits 8 s.
			Func<int, TimeSpan> waitAndRetry = retryAttempt => TimeSpan.FromSeconds(Math.Pow(2d, retryAttempt));
			// Called with the exception and the upcoming delay, so each failed attempt is logged
			// with its wait time.
			Action<Exception, TimeSpan, Context> retry = (exception, timespan, context) =>
				{
					this.Log.LogError(exception, "Retry - {Timespan} - Failed to submit the metric information to the '{Host}' Relativity instance.", timespan, this.ConnectionInfo.Host);
				};
			Func<HttpStatusCode, string> action = code => "APM log count";
			// Builds the failure message from the count and host, using the current culture.
			Func<HttpStatusCode, string> reason = code => string.Format(CultureInfo.CurrentCulture, CoreStrings.LogCountHttpPostExceptionMessage, count, this.ConnectionInfo.Host);
			// Runs with CancellationToken.None, so it cannot be cancelled from outside once
			// started.
			Task<string> responseMessage = client.RequestJsonPostAsync("/relativity.rest/api/Relativity.Telemetry.Services.Metrics.IMetricsModule/APM%20Manager/LogCountAsync", serialized, waitAndRetry, retry, action, reason, CancellationToken.None);
			this.Log.LogDebug("Successfully submitted the '{Name}' metric - Count = {Count} to the '{Host}' Relativity instance.", metric.Name, count, this.ConnectionInfo.Host);
			// The returned task is the post itself; only awaiting it shows whether the endpoint
			// accepted the metric.
			return responseMessage;
		}
		/// <summary>
		/// Submits the APM metric timer value asynchronously to the specified Relativity instance.
		/// </summary>
		/// <param name="metric">The metric name and group to submit.</param>
		/// <param name="milliseconds">The timer value in milliseconds.</param>
		/// <returns>The status of the asynchronous operation.</returns>
		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "The cleanup / dispose will occur in other non-static methods in the class.")]
		public Task SubmitTimerAsync(ApmMetric metric, double milliseconds)
		{
			// Same null guard as the count path.
			if (metric == null)
			{
				throw new ArgumentNullException(nameof(metric));
			}
			this.Log.LogDebug("Preparing to submit the '{Name}' timer metric (Milliseconds = {Milliseconds}) to the '{Host}' Relativity instance.", metric.Name, milliseconds, this.ConnectionInfo.Host);
			var client = new RestClient(new HttpConnectionInfo(this.ConnectionInfo), this.Log, this.TimeoutSeconds, this.MaxRetryAttempts);
			// Unlike the count path, this payload holds the ApmMetric object itself rather than an
			// ApmMetricDto, alongside milliseconds.
			var serialized = SerializationHelper.SerializeToJson(new { metric, milliseconds });
			// Uses the same 2^attempt-second backoff as SubmitCountAsync.
			Func<int, TimeSpan> waitAndRetry = retryAttempt => TimeSpan.FromSeconds(Math.Pow(2d, retryAttempt));
			Action<Exception, TimeSpan, Context> retry = (exception, timespan, context) =>
				{
					this.Log.LogError(exception, "Retry - {Timespan} - Failed to submit the timer metric information to the '{Host}' Relativity instance.", timespan, this.ConnectionInfo.Host);
				};
			Func<HttpStatusCode, string> action = code => "APM log timer count";
			Func<HttpStatusCode, string> reason = code => string.Format(CultureInfo.CurrentCulture, CoreStrings.LogCountHttpPostExceptionMessage, milliseconds, this.ConnectionInfo.Host);
			// Posts to the LogTimerAsync route with no caller cancellation, and returns the
			// pending post for the caller to await.
			Task<string> responseMessage = client.RequestJsonPostAsync("/relativity.rest/api/Relativity.Telemetry.Services.Metrics.IMetricsModule/APM%20Manager/LogTimerAsync", serialized, waitAndRetry, retry, action, reason, CancellationToken.None);
			this.Log.LogDebug("Successfully submitted the '{Name}' timer metric (Milliseconds = {Milliseconds}) to the '{Host}' Relativity instance.", metric.Name, milliseconds, this.ConnectionInfo.Host);
			return responseMessage;
		}
		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "The memory cache will be cleaned up as necessary.")]
		private async Task<Guid> GetWorkspaceGuidAsync(CancellationToken token)
		{
			// A WorkspaceId of -1 means no workspace, so Guid.Empty is returned without touching
			// the cache or the network.
			if (this.ServiceFactory.ConnectionInfo.WorkspaceId == -1)
			{
				return Guid.Empty;
			}
			try
			{
				// The key combines host and workspace id, so the same id on different instances
				// does not collide.
				string workspaceKey = CoreMemoryCacheKeys.CreateWorkspaceKey(this.ServiceFactory.ConnectionInfo.Host, this.ServiceFactory.ConnectionInfo.WorkspaceId);
				using (MemoryCacheRepository cacheRepository = new MemoryCacheRepository(TransferCache.Default))
				{
					// A cache hit skips the workspace service call entirely.
					Workspace workspace = cacheRepository.SelectByKey<Workspace>(workspaceKey);
					if (workspace == null)
					{
						workspace = await this.ServiceFactory.CreateWorkspaceService().GetWorkspaceAsync(this.ServiceFactory.ConnectionInfo.WorkspaceId, token).ConfigureAwait(false);
					}
					// Takes the first GUID. A null workspace or an empty Guids list both yield
					// Guid.Empty.
					return workspace?.Guids.FirstOrDefault() ?? Guid.Empty;
				}
			}
			catch (Exception exception)
			{
				// Any exception, including cancellation from the token, is logged and turned into
				// Guid.Empty so the metric is still sent.
				this.Log.LogError(exception, "Failed to retrieve the workspace '{WorkspaceId}' GUID values.", this.ConnectionInfo.WorkspaceId);
				return Guid.Empty;
			}
		}
	}
}
