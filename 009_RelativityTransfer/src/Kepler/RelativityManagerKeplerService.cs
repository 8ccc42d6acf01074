using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Polly;
using Relativity.DataTransfer.Legacy.SDK.ImportExport.V1;

namespace Relativity.Transfer.Kepler
{
	/// <summary>
	/// Represents Relativity Manager API implementation that uses Relativity Kepler services.
	/// </summary>
	internal sealed class RelativityManagerKeplerService : KeplerServiceBase, IRelativityManagerService
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="RelativityManagerKeplerService"/> class.
		/// </summary>
		public RelativityManagerKeplerService(
			RelativityConnectionInfo connectionInfo,
			ClientConfiguration configuration,
			ITransferLog log)
			: base(connectionInfo, configuration, log)
		{
		}

		/// <summary>
		/// Gets the instance setting.
		/// </summary>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The <see cref="Task"/>.
		/// </returns>
		public async Task<IEnumerable<InstanceSetting>> GetInstanceSettingsAsync(CancellationToken token)
		{
			// Retries on any exception, waiting 2^n seconds before retry n: with three attempts
			// the waits are 2, 4 and 8 seconds. The first call is not counted as a retry.
			return await Policy.Handle<Exception>().WaitAndRetryAsync(
				this.MaxRetryAttempts,
				retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
				(exception, span) => this.Log.LogError(
					exception,
					$"Get RDC configuration failed - retry span: {span}"))
				.ExecuteAsync(
					async ct =>
						{
							DataSet dataSet;
							// A fresh proxy is created and disposed on every attempt, so a failed
							// attempt does not reuse a broken proxy.
							using (IRelativityService service = this.CreateProxy<IRelativityService>())
							{
								IResultSet<DataSet> result = await service.RetrieveRdcConfigurationAsync(Guid.NewGuid().ToString())
									                             .ConfigureAwait(false);
								dataSet = result.Unwrap();
							}

							List<InstanceSetting> settings = new List<InstanceSetting>();
							// An empty data set, or a first table without the Name, Section and
							// Value columns, yields an empty list rather than an error.
							if (dataSet.Tables.Count > 0)
							{
								DataTable dataTable = dataSet.Tables[0];
								if (!dataTable.Columns.Contains("Name") || !dataTable.Columns.Contains("Section")
								    || !dataTable.Columns.Contains("Value"))
								{
									return settings;
								}

								foreach (DataRow row in dataSet.Tables[0].Rows)
								{
									// Only Name, Section and Value come from the row; a DBNull or
									// non-string cell becomes null through "as string".
									InstanceSetting setting = new InstanceSetting
									{
										ArtifactId = 0,
										Description = null,
										InitialValue = null,
										Machine = null,
										Name = row["Name"] as string,
										Section = row["Section"] as string,
										Value = row["Value"] as string
									};

									settings.Add(setting);
								}
							}

							return settings;
						},
					token).ConfigureAwait(false);
		}

		/// <summary>
		/// Indicates whether Relativity instance is in cloud.
		/// </summary>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The <see cref="Task{T}"/> whose result indicates whether Relativity instance is in cloud.
		/// </returns>
		public async Task<bool> GetCloudInstanceAsync(CancellationToken token)
		{
			// Section and name are matched without regard to case.
			InstanceSetting cloudInstance = await this.GetSingleInstanceSettingAsync("Relativity.Core", "CloudInstance", token)
				                                .ConfigureAwait(false);
			// A missing setting or a value that does not parse as a boolean both mean "not a cloud
			// instance".
			if (cloudInstance == null)
			{
				return false;
			}

			if (bool.TryParse(cloudInstance.Value, out bool isCloudInstance))
			{
				return isCloudInstance;
			}

			return false;
		}

		/// <summary>
		/// Returns the name of the BCP share specific for given workspace with specific ID.
		/// </summary>
		/// <param name="workspaceId">The ID of the workspace.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>BCP share path of the specific path of the given workspace.</returns>
		public Task<string> GetBcpSharePathAsync(int workspaceId, CancellationToken token)
		{
			// Accepts positive workspace IDs and the value -1; zero and other negative values are
			// rejected before any call is made.
			if (workspaceId < 1 && workspaceId != -1)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			return Policy.Handle<Exception>().WaitAndRetryAsync(
					this.MaxRetryAttempts,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, span) => this.Log.LogError(exception, $"Get BCP share path failed - retry span: {span}"))
				.ExecuteAsync(
					async ct =>
						{
							using (IFileIOService fileIoService = this.CreateProxy<IFileIOService>())
							{
								return await fileIoService.GetBcpSharePathAsync(workspaceId, Guid.NewGuid().ToString()).ConfigureAwait(false);
							}
						},
					token);
		}

		/// <summary>
		/// Gets the instance setting.
		/// </summary>
		/// <param name="section">
		/// The instance section name.
		/// </param>
		/// <param name="name">
		/// The instance setting name.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// A <see cref="Task{T}"/> object when awaited returns the setting with <paramref name="section"/>
		/// and <paramref name="name"/>, or null when none exists.
		/// </returns>
		public async Task<InstanceSetting> GetSingleInstanceSettingAsync(string section, string name, CancellationToken token)
		{
			// Fetches the whole settings list on every call, with its retry policy, then picks the
			// first match.
			IEnumerable<InstanceSetting> instanceSettingsAsync = await this.GetInstanceSettingsAsync(token).ConfigureAwait(false);
			InstanceSetting value = instanceSettingsAsync.FirstOrDefault(
				x => string.Compare(x.Section, section, StringComparison.OrdinalIgnoreCase) == 0
				     && string.Compare(x.Name, name, StringComparison.OrdinalIgnoreCase) == 0);
			return value;
		}

		/// <summary>
		/// Holds no resources of its own; each proxy is disposed after its call.
		/// </summary>
		public void Dispose()
		{
		}
	}
}
