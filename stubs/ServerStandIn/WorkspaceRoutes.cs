// Stand-in for the server's REST services behind the transfer core's look-ups (part 009): workspaces and their
// file shares and SQL servers, resource pools and servers, credentials, instance settings, the transfer API's
// configuration, the instance's version, and APM metrics (appended to <dataFolder>/apm-metrics.jsonl).
// Every route needs basic authentication of a user of instance.json.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ServerStandIn
{
	public partial class StandInServer
	{
		private const string RestApi = "/relativity.rest/api/";

		private readonly object metricsLock = new object();

		private void MapWorkspaceRoutes()
		{
			this.Map("GET", "/Relativity.REST/Relativity/Workspace", this.QueryWorkspaces);
			this.Map("POST", RestApi + "Relativity.Services.ResourcePool.IResourcePoolModule/Resource%20Pool%20Service/QueryAsync", c => this.QueryData(c, d => d.ResourcePools));
			this.Map("POST", RestApi + "Relativity.Services.ResourcePool.IResourcePoolModule/Resource%20Pool%20Service/RetrieveResourceServersAsync", this.RetrievePoolServers);
			this.Map("POST", RestApi + "Relativity.Services.ResourceServer.IResourceServerModule/Resource%20Server%20Manager/QueryAsync", c => this.QueryData(c, d => d.ResourceServers));
			this.Map("POST", RestApi + "Relativity.Services.ResourceServer.IResourceServerModule/File%20Share%20Resource%20Server%20Manager/QueryAsync", c => this.QueryData(c, d => d.ResourceServers.Where(IsFileShare)));
			this.Map("POST", RestApi + "Relativity.Services.ResourceServer.IResourceServerModule/Resource%20Server%20Manager/RetrieveAsperaCredentialsAsync", this.RetrieveAsperaCredentials);
			this.Map("POST", RestApi + "Relativity.Services.Credential.ICredentialModule/CredentialManager/QueryAsync", c => this.QueryData(c, d => d.Credentials));
			this.Map("POST", RestApi + "Relativity.Services.InstanceSetting.IInstanceSettingModule/Instance%20Setting%20Manager/QueryAsync", c => this.QueryData(c, d => d.InstanceSettings));
			this.Map("POST", RestApi + "Relativity.DataTransfer.Legacy.SDK.ImportExport.V1.IImportExportModule/TAPI%20Configuration%20Service/GetConfigurationAsync", this.GetTapiConfiguration);
			this.Map("POST", RestApi + "Relativity.Services.InstanceDetails.IInstanceDetailsModule/InstanceDetailsService/GetRelativityVersionAsync", c => this.WithData(c, d => Reply(c, 200, JsonConvert.SerializeObject(d.Version))));
			this.Map("POST", RestApi + "Relativity.Telemetry.Services.Metrics.IMetricsModule/APM%20Manager/LogCountAsync", c => this.RecordMetric(c, "count"));
			this.Map("POST", RestApi + "Relativity.Telemetry.Services.Metrics.IMetricsModule/APM%20Manager/LogTimerAsync", c => this.RecordMetric(c, "timer"));

			this.Map("GET", "/Relativity.REST/Workspace/{workspaceId}/FileShareResourceServers", c => this.WorkspaceServers(c, "FileShareResourceServers", s => new JObject { ["Artifact ID"] = s["ArtifactID"], ["Name"] = s["Name"] }));
			this.Map("GET", "/Relativity.REST/Workspace/{workspaceId}/SqlResourceServers", c => this.WorkspaceServers(c, "SqlResourceServers", s => s));
		}

		private static bool IsFileShare(JObject server)
		{
			return string.Equals((string)server.SelectToken("ServerType.Name"), "Fileshare", StringComparison.OrdinalIgnoreCase);
		}

		private void WithData(HttpListenerContext context, Action<InstanceData> reply)
		{
			InstanceData data = this.Authorized(context);
			if (data != null)
			{
				reply(data);
			}
		}

		private void QueryData(HttpListenerContext context, Func<InstanceData, IEnumerable<JObject>> items)
		{
			this.WithData(context, data => Reply(context, 200, InstanceData.QueryResultSet(InstanceData.Query(items(data), InstanceData.ConditionOf(ReadBody(context))))));
		}

		private void QueryWorkspaces(HttpListenerContext context)
		{
			this.WithData(context, data =>
			{
				List<JObject> workspaces = InstanceData.Query(data.Workspaces, context.Request.QueryString["condition"]).ToList();
				Reply(context, 200, JsonConvert.SerializeObject(new { TotalResultCount = workspaces.Count, ResultCount = workspaces.Count, Results = workspaces }));
			});
		}

		private void WorkspaceServers(HttpListenerContext context, string list, Func<JObject, object> shape)
		{
			this.WithData(context, data =>
			{
				int workspaceId = int.Parse(RouteValue(context, "workspaceId"));
				JObject workspace = data.Workspaces.FirstOrDefault(x => (int)x["Case Artifact ID"] == workspaceId);
				if (workspace == null)
				{
					Reply(context, 404, "{\"Message\":\"The workspace does not exist.\"}");
					return;
				}

				IEnumerable<JObject> servers = (workspace[list] ?? new JArray()).Select(id => data.FindServer((int)id)).Where(x => x != null);
				Reply(context, 200, JsonConvert.SerializeObject(servers.Select(shape)));
			});
		}

		private void RetrievePoolServers(HttpListenerContext context)
		{
			this.WithData(context, data =>
			{
				int poolId = (int)JObject.Parse(ReadBody(context)).SelectToken("resourcePool.ArtifactID");
				JObject pool = data.ResourcePools.FirstOrDefault(x => (int)x["ArtifactID"] == poolId);
				IEnumerable<JObject> servers = (pool?["ResourceServers"] ?? new JArray()).Select(id => data.FindServer((int)id)).Where(x => x != null);
				Reply(context, 200, JsonConvert.SerializeObject(servers));
			});
		}

		private void RetrieveAsperaCredentials(HttpListenerContext context)
		{
			this.WithData(context, data =>
			{
				JObject server = data.FindServer((int)JObject.Parse(ReadBody(context))["artifactId"]);
				JToken credentialId = server?["AsperaCredentialID"];
				JObject credential = credentialId == null ? null : data.Credentials.FirstOrDefault(x => (int)x["ArtifactID"] == (int)credentialId);
				Reply(context, 200, JsonConvert.SerializeObject(new { AsperaCredential = credential }));
			});
		}

		private void GetTapiConfiguration(HttpListenerContext context)
		{
			this.WithData(context, data =>
			{
				if (!data.HasTapiConfigurationEndpoint)
				{
					Reply(context, 404, "{\"Message\":\"No such service.\"}");
					return;
				}

				string Setting(string section, string name) => (string)data.InstanceSettings.FirstOrDefault(x => (string)x["Section"] == section && (string)x["Name"] == name)?["Value"];
				bool.TryParse(Setting("Relativity.Core", "CloudInstance"), out bool cloud);
				uint? rate = uint.TryParse(Setting("Relativity.DataTransfer", "TapiMaxAllowedTargetDataRateMbps"), out uint value) ? value : (uint?)null;
				Reply(context, 200, JsonConvert.SerializeObject(new { IsCloudInstance = cloud, TapiMaxAllowedTargetDataRateMbps = rate }));
			});
		}

		private void RecordMetric(HttpListenerContext context, string kind)
		{
			this.WithData(context, data =>
			{
				JObject metric = JObject.Parse(ReadBody(context));
				metric["kind"] = kind;
				lock (this.metricsLock)
				{
					File.AppendAllText(Path.Combine(this.DataFolder, "apm-metrics.jsonl"), metric.ToString(Formatting.None) + Environment.NewLine);
				}

				Reply(context, 200, string.Empty);
			});
		}
	}
}
