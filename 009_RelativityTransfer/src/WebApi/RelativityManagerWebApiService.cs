/*
 * Reads instance settings from the legacy RelativityManager.asmx web service through the
 * WebApiService base, which supplies credentials, cookies, timeout, retry count, logging and
 * relogin handling. GetInstanceSettingsAsync maps the first table of the returned DataSet to
 * InstanceSetting objects. GetSingleInstanceSettingAsync and GetCloudInstanceAsync filter that
 * full list instead of asking the service for one value.
 */
using Polly;
using Relativity.Transfer.Resources;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer.WebApi
{
	/// <summary>
	/// Defines a simple Web API v1.0 service for Relativity RelativityManager.asmx object.
	/// </summary>
	[Obsolete("WebAPI support will be removed in upcoming releases. In order to communicate with Relativity use Kepler Services. For more information, see KeplerServiceBase class.")]
	internal sealed class RelativityManagerWebApiService : WebApiService, IRelativityManagerService
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="RelativityManagerWebApiService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="configuration">The Relativity.Transfer configuration.</param>
		/// <param name="userManagerService">Provides methods to log into Relativity Web API.</param>
		/// <param name="log">The verbose logger.</param>
		public RelativityManagerWebApiService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, IUserManagerService userManagerService, ITransferLog log)
			: base(connectionInfo, configuration, userManagerService, log)
		{
		}

		private RelativityManager RelativityManagerInstance { get; set; }

		/// <inheritdoc />
		public Task<IEnumerable<InstanceSetting>> GetInstanceSettingsAsync(CancellationToken token)
		{
			// Base initialization is guarded, but this override has no guard of its own, so every
			// call builds a new RelativityManager client.
			this.Initialize();

			// The wait before retry n is 2^n seconds, so a MaxRetryAttempts of 3 waits 2, 4 and 8
			// seconds. Every exception type is retried, and CheckLogin logs in again when the
			// failure text marks access denied or an expired login.
			var retryPolicy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					retryCount: this.MaxRetryAttempts,
					sleepDurationProvider: retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					onRetry: (exception, span) =>
					{
						this.Log.LogError(exception, $"Get RDC configuration failed - retry span: {span}");
						this.CheckLogin(exception);
					});

			return retryPolicy.ExecuteAsync(
				async ct =>
				{
					DataSet dataSet = await Task.Factory.FromAsync(
						(callback, stateObject) => this.RelativityManagerInstance.BeginRetrieveRdcConfiguration(callback, stateObject),
						this.RelativityManagerInstance.EndRetrieveRdcConfiguration,
						null).ConfigureAwait(false);

					var settings = new List<InstanceSetting>();

					// A DataSet with no tables, or a first table that lacks any of the Name,
					// Section or Value columns, yields an empty list rather than an error.
					if (dataSet.Tables.Count <= 0)
					{
						return settings;
					}

					DataTable table = dataSet.Tables[0];

					if (!table.Columns.Contains("Name") || !table.Columns.Contains("Section") || !table.Columns.Contains("Value"))
					{
						return settings;
					}

					foreach (DataRow item in dataSet.Tables[0].Rows)
					{
						// Only name, section and value come from the row; a cell that is DBNull or
						// not a string becomes null through the as cast.
						var setting = new InstanceSetting
						{
							ArtifactId = 0,
							Description = null,
							InitialValue = null,
							Machine = null,
							Name = item["Name"] as string,
							Section = item["Section"] as string,
							Value = item["Value"] as string,
						};

						settings.Add(setting);
					}

					return (IEnumerable<InstanceSetting>)settings;
				},
				token);
		}

		/// <inheritdoc />
		public async Task<InstanceSetting> GetSingleInstanceSettingAsync(string section, string name, CancellationToken token)
		{
			IEnumerable<InstanceSetting> settings = await this.GetInstanceSettingsAsync(token).ConfigureAwait(false);
			// Section and name match case-insensitively and the first hit wins; null when none
			// matches.
			InstanceSetting matched = settings.FirstOrDefault(
				x =>
					string.Compare(x.Section, section, StringComparison.OrdinalIgnoreCase) == 0
					&& string.Compare(x.Name, name, StringComparison.OrdinalIgnoreCase) == 0);
			return matched;
		}

		/// <inheritdoc />
		public async Task<bool> GetCloudInstanceAsync(CancellationToken token)
		{
			InstanceSetting instanceSetting = await this.GetSingleInstanceSettingAsync("Relativity.Core", "CloudInstance", token).ConfigureAwait(false);
			bool boolValue;
			// True only when the setting exists and its value parses as true, such as "True" or
			// "true"; a missing setting or a value like "1" yields false.
			return instanceSetting == null ? false : bool.TryParse(instanceSetting.Value, out boolValue) && boolValue;
		}

		/// <inheritdoc />
		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);

			if (disposing && this.RelativityManagerInstance != null)
			{
				this.RelativityManagerInstance.Dispose();
				this.RelativityManagerInstance = null;
			}
		}

		/// <inheritdoc />
		protected override void Initialize()
		{
			base.Initialize();

			// The client is built like the base FileIO client, with the Web API credential if set,
			// else the general credential, and with the URL ending in RelativityManager.asmx.
			this.RelativityManagerInstance = new RelativityManager
			{
				Credentials = WebApiService.GetWebApiHttpCredential(this.ConnectionInfo).CreateCredentials(),
				CookieContainer = this.Configuration.CookieContainer,
				Timeout = (int)TimeSpan.FromSeconds(this.TimeoutSeconds).TotalMilliseconds,
				Url = UrlHelper.Combine(WebApiService.GetWebApiServiceUrl(this.ConnectionInfo, this.Log), "RelativityManager.asmx").ToString()
			};
		}
	}
}
