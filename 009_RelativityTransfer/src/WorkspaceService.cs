/*
 * Reads workspaces from the Relativity REST API and turns each returned record into a Workspace,
 * and on request fills in its file share and SQL resource servers. The overloads fill in defaults:
 * no condition, no details, CancellationToken.None, and ConnectionInfo.WorkspaceId when no
 * workspace id is given. With details, each workspace makes two further queries, for file shares
 * and for SQL servers, and the SQL query also fetches one credential per server. Every GET goes
 * through GetAsync, which builds a fresh RestClient that retries with exponentially growing
 * delays.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.Dto;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Represents the workspace service: reads workspaces and, with details, their file share and SQL
	/// resource servers from the Relativity server.
	/// </summary>
	internal class WorkspaceService : RestServiceBase, IWorkspaceService
	{
		/// <summary>
		/// Base query path. A condition, when given, is appended as an escaped query-string value.
		/// </summary>
		private const string WorkspacesEndpoint = "/Relativity.REST/Relativity/Workspace";

		/// <summary>
		/// This constructor and the next one only differ in where the retry count and timeout come
		/// from; GetAsync reads both from the base class on every request.
		/// </summary>
		public WorkspaceService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
			: base(connectionInfo, configuration, log)
		{
		}

		public WorkspaceService(RelativityConnectionInfo connectionInfo, ITransferLog log, int maxRetryAttempts, double timeoutSeconds)
			: base(connectionInfo, log, maxRetryAttempts, timeoutSeconds)
		{
		}

		public Task<IEnumerable<Workspace>> GetAllWorkspacesAsync()
		{
			// Shortest form: no condition, which returns every workspace, no server details and no
			// cancellation.
			return this.GetAllWorkspacesAsync(null, false, CancellationToken.None);
		}

		public Task<IEnumerable<Workspace>> GetAllWorkspacesAsync(bool details)
		{
			return this.GetAllWorkspacesAsync(null, details, CancellationToken.None);
		}

		public Task<IEnumerable<Workspace>> GetAllWorkspacesAsync(CancellationToken token)
		{
			return this.GetAllWorkspacesAsync(null, false, token);
		}

		public Task<IEnumerable<Workspace>> GetAllWorkspacesAsync(bool details, CancellationToken token)
		{
			return this.GetAllWorkspacesAsync(null, details, token);
		}

		public Task<IEnumerable<Workspace>> GetAllWorkspacesAsync(string condition, CancellationToken token)
		{
			return this.GetAllWorkspacesAsync(condition, false, token);
		}

		public async Task<IEnumerable<Workspace>> GetAllWorkspacesAsync(string condition, bool details, CancellationToken token)
		{
			this.Log.LogDebug("Preparing to retrieve the workspaces that match the '{Condition}' query condition from the '{Host}' Relativity server.", condition, this.ConnectionInfo.Host);
			// A null or empty condition sends the bare endpoint. Otherwise the condition is
			// escaped as one value, so spaces become %20 and '=' becomes %3D, and the condition
			// cannot break the query string.
			string endpoint = string.IsNullOrEmpty(condition) ? WorkspacesEndpoint : $"{WorkspacesEndpoint}?condition={Uri.EscapeDataString(condition)}";
			WorkspaceResultsDto results = await this.GetAsync<WorkspaceResultsDto>(endpoint, "query workspaces by condition", CoreStrings.WorkspaceConditionHttpGetExceptionMessage, token).ConfigureAwait(false);
			var workspaces = new List<Workspace>();
			foreach (WorkspaceDto dto in results.Results)
			{
#pragma warning disable 618
				// Warning 618 is the obsolete-member warning, so at least one of these members is
				// marked obsolete. DefaultFileShareUncPath starts as the record's raw
				// DefaultFileLocation, and GetResourceServersAsync replaces it only when a
				// matching file share is found.
				var workspace = new Workspace { ArtifactId = dto.ArtifactId, Name = dto.Name, DownloadHandlerUrl = dto.DownloadHandlerUrl, DefaultFileShareUncPath = dto.DefaultFileLocation };
#pragma warning restore 618
				if (details)
				{
					// The workspaces are filled one after another, not in parallel, so a list of N
					// workspaces with details waits on at least 2N queries in turn.
					await this.GetResourceServersAsync(workspace, dto.DefaultFileLocation, token).ConfigureAwait(false);
				}

				workspaces.Add(workspace);
			}

			this.Log.LogDebug("Successfully retrieved {WorkspaceCount} workspaces from the '{Host}' Relativity server.", workspaces.Count, this.ConnectionInfo.Host);
			return workspaces;
		}

		public Task<Workspace> GetWorkspaceAsync()
		{
			return this.GetWorkspaceAsync(this.ConnectionInfo.WorkspaceId, CancellationToken.None);
		}

		public Task<Workspace> GetWorkspaceAsync(CancellationToken token)
		{
			return this.GetWorkspaceAsync(this.ConnectionInfo.WorkspaceId, token);
		}

		public Task<Workspace> GetWorkspaceAsync(int workspaceArtifactId)
		{
			return this.GetWorkspaceAsync(workspaceArtifactId, CancellationToken.None);
		}

		public async Task<Workspace> GetWorkspaceAsync(int workspaceArtifactId, CancellationToken token)
		{
			// Admin workspace ids return the shared Workspace.AdminWorkspace at once, with no
			// request and no cache write.
			if (Workspace.IsAdminWorkspace(workspaceArtifactId))
			{
				return Workspace.AdminWorkspace;
			}

			// For id 1015 the condition is ('Case Artifact ID' == 1015), and details is true, so
			// the result comes back with its servers filled in.
			IEnumerable<Workspace> workspaces = await this.GetAllWorkspacesAsync($"('Case Artifact ID' == {workspaceArtifactId})", true, token).ConfigureAwait(false);
			// No match throws TransferException. If several records match, the first one is used.
			Workspace workspace = workspaces.FirstOrDefault() ?? throw new TransferException(CoreStrings.WorkspaceNotFoundExceptionMessage);
			using (var cache = new MemoryCacheRepository(TransferCache.Default))
			{
				// Only this lookup path stores the workspace, keyed by host and id, so a later
				// upsert for the same key replaces it. The repository wrapper is disposed right
				// after the single write.
				cache.Upsert(CoreMemoryCacheKeys.CreateWorkspaceKey(this.ConnectionInfo.Host, workspaceArtifactId), workspace);
			}

			return workspace;
		}

		public Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync()
		{
			return this.GetFileShareResourceServersAsync(this.ConnectionInfo.WorkspaceId, CancellationToken.None);
		}

		public Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(CancellationToken token)
		{
			return this.GetFileShareResourceServersAsync(this.ConnectionInfo.WorkspaceId, token);
		}

		public Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(int workspaceArtifactId)
		{
			return this.GetFileShareResourceServersAsync(workspaceArtifactId, CancellationToken.None);
		}

		/// <summary>
		/// Reads the workspace's file locations, then the file share servers behind them with their credentials.
		/// </summary>
		public async Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(int workspaceArtifactId, CancellationToken token)
		{
			List<WorkspaceFileLocationDto> locations = await this.GetAsync<List<WorkspaceFileLocationDto>>($"/Relativity.REST/Workspace/{workspaceArtifactId}/FileShareResourceServers", "query the workspace file share resource servers", CoreStrings.WorkspaceFileShareResourceServersHttpGetExceptionMessage, token).ConfigureAwait(false);
			// The location query only yields ids and names. Select is lazy, so these
			// ResourceServer objects are built when the resource server service enumerates them.
			var servers = locations.Select(x => new ResourceServer { ArtifactId = x.ArtifactId, Name = x.Name });
			// The resource server service turns the bare id/name pairs into full
			// FileShareResourceServer objects. This method returns that service's result as it is.
			return await this.ServiceFactory.CreateResourceServerService().GetFileShareResourceServersAsync(servers, token).ConfigureAwait(false);
		}

		public Task<IEnumerable<SqlResourceServer>> GetSqlResourceServersAsync()
		{
			return this.GetSqlResourceServersAsync(this.ConnectionInfo.WorkspaceId, CancellationToken.None);
		}

		public Task<IEnumerable<SqlResourceServer>> GetSqlResourceServersAsync(CancellationToken token)
		{
			return this.GetSqlResourceServersAsync(this.ConnectionInfo.WorkspaceId, token);
		}

		public Task<IEnumerable<SqlResourceServer>> GetSqlResourceServersAsync(int workspaceArtifactId)
		{
			return this.GetSqlResourceServersAsync(workspaceArtifactId, CancellationToken.None);
		}

		/// <summary>
		/// Reads the workspace's SQL servers, each with its transfer credential.
		/// </summary>
		public async Task<IEnumerable<SqlResourceServer>> GetSqlResourceServersAsync(int workspaceArtifactId, CancellationToken token)
		{
			List<SqlResourceServerDto> dtos = await this.GetAsync<List<SqlResourceServerDto>>($"/Relativity.REST/Workspace/{workspaceArtifactId}/SqlResourceServers", "query the workspace SQL resource servers", CoreStrings.WorkspaceSqlResourceServersHttpGetExceptionMessage, token).ConfigureAwait(false);
			// The RelativityOne flag is read once and copied into every server built below.
			bool cloudInstance = await this.GetIsRelativityOneInstanceAsync(token).ConfigureAwait(false);
			ICredentialService credentialService = this.ServiceFactory.CreateCredentialService();
			var servers = new List<SqlResourceServer>();
			foreach (SqlResourceServerDto dto in dtos)
			{
				// Each server's credential is awaited in turn, so the number of credential
				// requests equals the number of SQL servers. A missing ServerType gives type id 0
				// and a null name.
				servers.Add(new SqlResourceServer
				{
					ArtifactId = dto.ArtifactId,
					AsperaCredential = await credentialService.GetResourceServerAsperaCredentialAsync(dto.ArtifactId, token).ConfigureAwait(false),
					BcpPath = dto.BcpPath,
					CloudInstance = cloudInstance,
					Name = dto.Name,
					ResourceServerType = new ResourceServerType { ArtifactId = dto.ServerType?.ArtifactId ?? 0, Name = dto.ServerType?.Name },
					Version = dto.Version
				});
			}

			return servers;
		}

		private static bool IsType(SqlResourceServer server, string name, string altName)
		{
			// The type name is null when the server has no type; string.Equals then fails against
			// any non-null name, so such a server is never matched.
			string type = server.ResourceServerType?.Name;
			// Either accepted name counts, compared without regard to case, so a server labelled
			// with the alternate name is still found as primary or distributed.
			return string.Equals(type, name, StringComparison.OrdinalIgnoreCase) || string.Equals(type, altName, StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>
		/// Fills the workspace's servers; the default file location names (or is the UNC path of) one of its file shares.
		/// </summary>
		private async Task GetResourceServersAsync(Workspace workspace, string defaultFileLocation, CancellationToken token)
		{
			List<FileShareResourceServer> fileShares = (await this.GetFileShareResourceServersAsync(workspace.ArtifactId, token).ConfigureAwait(false)).ToList();
			// File shares are fetched before SQL servers. A failure in either query propagates,
			// and the workspace's server properties are then left unset.
			List<SqlResourceServer> sqlServers = (await this.GetSqlResourceServersAsync(workspace.ArtifactId, token).ConfigureAwait(false)).ToList();
			workspace.FileShareResourceServers = fileShares;
			workspace.SqlResourceServers = sqlServers;
			// The first server of each type wins. When no server has that type, the property is
			// set to null.
			workspace.PrimarySqlResourceServer = sqlServers.FirstOrDefault(x => IsType(x, ResourceServerType.SqlPrimaryResourceServerType, ResourceServerType.SqlPrimaryAltResourceServerType));
			workspace.DistributedSqlResourceServer = sqlServers.FirstOrDefault(x => IsType(x, ResourceServerType.SqlDistributedResourceServerType, ResourceServerType.SqlDistributedAltResourceServerType));
			// A share matches on its name or on its UNC path, ignoring case and trailing
			// backslashes, so \\server\share\ matches \\SERVER\share. When the location and a
			// share's UNC path are both null, the second test is true and that share is picked.
			FileShareResourceServer defaultServer = fileShares.FirstOrDefault(x => string.Equals(x.Name, defaultFileLocation, StringComparison.OrdinalIgnoreCase)
				|| string.Equals(x.UncPath?.TrimEnd('\\'), defaultFileLocation?.TrimEnd('\\'), StringComparison.OrdinalIgnoreCase));
			if (defaultServer == null)
			{
				// Without a match only a warning is logged. DefaultFileShare stays unset and
				// DefaultFileShareUncPath keeps the raw location from the query.
				this.Log.LogWarning(CoreStrings.WorkspaceDefaultFileShareNotFoundExceptionMessage);
				return;
			}

			// The default share is wrapped with the other two constructor arguments left null.
			workspace.DefaultFileShare = new RelativityFileShare(defaultServer, null, null);
			// The raw location is replaced by the matched server's own UNC path, so the stored
			// value no longer depends on how the location was spelled.
			workspace.DefaultFileShareUncPath = defaultServer.UncPath;
		}

		/// <summary>
		/// The retry delay is 2^attempt seconds, so retries 1, 2 and 3 wait 2, 4 and 8 seconds.
		/// Each retry is logged with the operation title, and the error message is formatted with
		/// the host as its first argument. The status code is ignored by both lambdas.
		/// </summary>
		private Task<T> GetAsync<T>(string endpoint, string title, string message, CancellationToken token)
			where T : class, new()
		{
			var api = new RestClient(new HttpConnectionInfo(this.ConnectionInfo), this.Log, this.TimeoutSeconds, this.MaxRetryAttempts);
			return api.RequestGetAsync<T>(
				endpoint,
				retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
				(exception, timespan, context) => this.Log.LogError(exception, "Retry - {Timespan} - Failed to {Operation}.", timespan, title),
				code => title,
				code => string.Format(CultureInfo.CurrentCulture, message, this.ConnectionInfo.Host),
				token);
		}
	}
}
