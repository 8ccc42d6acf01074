using System;
using System.Data;
using System.Linq;
using System.Collections.Generic;
using System.Net;
using System.Threading.Tasks;
using System.Threading;

using Polly;

using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a client for the Relativity Web API.
	/// </summary>
	internal sealed class RelativityManagerService : WebApiService, IRelativityManagerService
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="RelativityManagerService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity Web API connection information.</param>
		/// <param name="configuration">The configuration.</param>
		/// <param name="userManagerService">A user manager service instance.</param>
		/// <param name="log">A transfer log instance.</param>
		public RelativityManagerService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, IUserManagerService userManagerService, ITransferLog log)
			: base(connectionInfo, configuration, userManagerService, log)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="RelativityManagerService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity Web API connection information.</param>
		/// <param name="configuration">The configuration.</param>
		/// <param name="userManagerService">A user manager service instance.</param>
		/// <param name="log">A transfer log instance.</param>
		/// <param name="maxRetryAttempts">The maximum retry attempts.</param>
		/// <param name="timeoutSeconds">The timeout in seconds.</param>
		public RelativityManagerService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, IUserManagerService userManagerService, ITransferLog log, int maxRetryAttempts, double timeoutSeconds)
			: base(connectionInfo, configuration, userManagerService, log, maxRetryAttempts, timeoutSeconds)
		{
		}

		private RelativityManager RelativityManagerInstance { get; set; }

		/// <summary>
		/// Obtains the instance settings asynchronously.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// A task representing the operation.
		/// </returns>
		public Task<IEnumerable<InstanceSetting>> GetInstanceSettingsAsync(CancellationToken token)
		{
			// Builds a fresh proxy with the current credentials, timeout and URL before every
			// call, so settings changed since the previous call take effect.
			Initialize();

			// Every exception is retried after 2^attempt seconds (2 s, then 4 s, then 8 s), so a
			// MaxRetryAttempts of 3 allows four calls and up to 14 s of waiting before the last
			// exception propagates.
			var retryPolicy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					MaxRetryAttempts,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, span) =>
					{
						Log.LogError(exception, $"Get RDC configuration failed - retry span: {span}");
						// Runs after each failed attempt except the last, before the wait begins.
						CheckLogin(exception);
					});

			return retryPolicy.ExecuteAsync<IEnumerable<InstanceSetting>>(async ct =>
			{
				// Wraps the ASMX Begin/End pair in a task. The call does not observe the
				// cancellation token, so only the proxy Timeout bounds a single attempt.
				var result = await System.Threading.Tasks.Task.Factory.FromAsync(
					(callback, stateObject) => RelativityManagerInstance.BeginRetrieveRdcConfiguration(callback, stateObject),
					RelativityManagerInstance.EndRetrieveRdcConfiguration,
					null).ConfigureAwait(false);

				var instanceSettings = new List<InstanceSetting>();

				// A response with no table, or whose first table lacks any of the three columns,
				// yields an empty list rather than an error, so it is not retried.
				if (result.Tables.Count > 0)
				{
					DataTable table = result.Tables[0];
					if (table.Columns.Contains("Name") &&
					    table.Columns.Contains("Section") &&
					    table.Columns.Contains("Value"))
					{
						foreach (DataRow row in result.Tables[0].Rows)
						{
							// Only Name, Section and Value come from the row. "as string" leaves a
							// property null when the cell is DBNull or not a string.
							var instanceSetting = new InstanceSetting
							{
								ArtifactId = 0,
								Description = null,
								InitialValue = null,
								Machine = null,
								Name = row["Name"] as string,
								Section = row["Section"] as string,
								Value = row["Value"] as string,
							};
							instanceSettings.Add(instanceSetting);
						}
					}
				}
				return instanceSettings;
			}, token);
		}

		/// <summary>
		/// Obtains a single instance setting asynchronously.
		/// </summary>
		/// <param name="section">The instance setting section.</param>
		/// <param name="name">The instance setting name.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// A task representing the operation.
		/// </returns>
		public async Task<InstanceSetting> GetSingleInstanceSettingAsync(string section, string name, CancellationToken token)
		{
			var instanceSettings = await GetInstanceSettingsAsync(token).ConfigureAwait(false);
			// Reloads every setting on each lookup. Section and name are compared ordinally,
			// ignoring case; among duplicates the first match wins, and null means no match.
			var instanceSetting = instanceSettings.FirstOrDefault(x => string.Compare(x.Section, section, StringComparison.OrdinalIgnoreCase) == 0 && string.Compare(x.Name, name, StringComparison.OrdinalIgnoreCase) == 0);
			return instanceSetting;
		}

		/// <summary>
		/// Checks to see if the instance is on the cloud asynchronously.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// A task indicating whether or not the instance is on the cloud.
		/// </returns>
		public async Task<bool> GetCloudInstanceAsync(CancellationToken token)
		{
			InstanceSetting instanceSetting = await GetSingleInstanceSettingAsync("Relativity.Core", "CloudInstance", token).ConfigureAwait(false);
			if (instanceSetting == null)
			{
				return false;
			}

			bool cloudInstanceValue;
			// True only for a value that bool.TryParse reads as true, such as "True" or " true ".
			// A missing setting or a value like "1" gives false.
			return bool.TryParse(instanceSetting.Value, out cloudInstanceValue) && cloudInstanceValue;
		}

		/// <inheritdoc />
		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);

			if (disposing)
			{
				if (this.RelativityManagerInstance != null)
				{
					this.RelativityManagerInstance.Dispose();
					this.RelativityManagerInstance = null;
				}
			}
		}

		/// <inheritdoc />
		protected override void Initialize()
		{
			base.Initialize();

			// Timeout is in whole milliseconds, so 2.5 seconds becomes 2500, and any fraction of a
			// millisecond is dropped by the cast.
			this.RelativityManagerInstance = new RelativityManager
			{
				Credentials = GetWebApiHttpCredential(ConnectionInfo).CreateCredentials(),
				CookieContainer = Configuration.CookieContainer,
				Timeout = (int)TimeSpan.FromSeconds(TimeoutSeconds).TotalMilliseconds,
				Url = UrlHelper.Combine(GetWebApiServiceUrl(ConnectionInfo, Log), "RelativityManager.asmx")
					.ToString(),
			};
		}
	}
}
