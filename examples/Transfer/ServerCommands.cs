// Example of the transfer core's server look-ups (jobs S3-S8) against a Relativity instance or the stand-in
// (stubs/ServerStandIn): every command takes <url> <user> <password> and prints what the services return.
namespace TransferExample
{
	using System;
	using System.IO;
	using System.Linq;
	using System.Threading;
	using System.Threading.Tasks;
	using Relativity.Transfer;
	using Relativity.Transfer.WebApi;

	public static class ServerCommands
	{
		private const string Usage = @"usage: Transfer.exe <command> <url> <user> <password> ...
  workspace <id>                         the workspace, its file shares and SQL servers
  storage <workspaceId>|pool:<name>      the file storage search (valid and invalid shares)
  settings [<section> <name>]            instance settings, cloud flag, max target rate; 'settings ... rate <mbps>' throttles a rate
  lookups                                resource pools and their servers, file share servers, credentials
  login [<workspaceId>]                  legacy WebAPI: log in, read the settings, the workspace's bulk-load share
  staging <fileShareId> list <path> | delete <path>...   staging file operations
  apm <metricName> <count>               submit an APM counter
  check <workspaceId>                    connection check with diagnostics messages";

		public static int Run(string[] args)
		{
			if (args.Length < 4)
			{
				Console.WriteLine(Usage);
				return 1;
			}

			var log = new ConsoleErrorLog();
			var configuration = new ClientConfiguration { MaxHttpRetryAttempts = 1, HttpTimeoutSeconds = 30 };
			int workspaceId = args.Length > 4 && int.TryParse(args[4], out int id) ? id : -1;
			var connection = new RelativityConnectionInfo(new Uri(args[1]), new BasicAuthenticationCredential(args[2], args[3]), workspaceId);
			var factory = new ServiceFactory(connection, configuration, log);
			string[] rest = args.Skip(4).ToArray();
			try
			{
				switch (args[0])
				{
					case "workspace": PrintWorkspace(factory.CreateWorkspaceService().GetWorkspaceAsync(workspaceId).Result); break;
					case "storage": Storage(connection, configuration, log, rest[0]); break;
					case "settings": Settings(factory, log, rest); break;
					case "lookups": Lookups(factory); break;
					case "login": Login(factory, connection, workspaceId); break;
					case "staging": Staging(factory, rest); break;
					case "apm": factory.CreateApmMetricsService().SubmitCountAsync(new ApmMetric { Name = rest[0] }, long.Parse(rest[1])).Wait(); Console.WriteLine($"submitted {rest[0]} = {rest[1]}"); break;
					case "check": return Check(connection, configuration, log);
					default: Console.WriteLine(Usage); return 1;
				}

				return 0;
			}
			catch (Exception e)
			{
				Exception inner = e is AggregateException aggregate ? aggregate.InnerException : e;
				Console.WriteLine($"error: {inner.GetType().Name}: {inner.Message}");
				return 2;
			}
		}

		private static void PrintWorkspace(Workspace workspace)
		{
			Console.WriteLine($"workspace {workspace.ArtifactId} '{workspace.Name}', default file share {workspace.DefaultFileShareUncPath}");
			workspace.FileShareResourceServers.ToList().ForEach(x => Console.WriteLine($"  file share {x.ArtifactId} '{x.Name}' {x.UncPath}"));
			workspace.SqlResourceServers.ToList().ForEach(x => Console.WriteLine($"  sql server {x.ArtifactId} '{x.Name}' ({x.ResourceServerType.Name}) bcp {x.BcpPath}"));
		}

		private static void Storage(RelativityConnectionInfo connection, ClientConfiguration configuration, ITransferLog log, string target)
		{
			var context = target.StartsWith("pool:", StringComparison.Ordinal)
				? new FileStorageSearchContext { ResourcePoolName = target.Substring(5) }
				: new FileStorageSearchContext { WorkspaceId = int.Parse(target) };
			FileStorageSearchResults results = new FileStorageSearch(connection, configuration, log).SearchAsync(context).Result;
			Console.WriteLine($"cloud instance: {results.CloudInstance}");
			results.FileShares.ToList().ForEach(x => Console.WriteLine($"  file share {x.ArtifactId} '{x.Name}' {x.Url}"));
			results.InvalidFileShares.ToList().ForEach(x => Console.WriteLine($"  invalid file share {x.ArtifactId} '{x.Name}': {x.Error}"));
			results.BulkLoadFileShares.ToList().ForEach(x => Console.WriteLine($"  bulk-load share {x.ArtifactId} '{x.Name}' {x.Url}"));
			results.InvalidBulkLoadFileShare.ToList().ForEach(x => Console.WriteLine($"  invalid bulk-load share {x.ArtifactId} '{x.Name}': {x.Error}"));
		}

		private static void Settings(ServiceFactory factory, ITransferLog log, string[] rest)
		{
			IInstanceSettingService settings = factory.CreateInstanceSettingService();
			if (rest.Length >= 2 && rest[0] != "rate")
			{
				InstanceSetting setting = settings.GetSingleAsync(rest[0], rest[1], CancellationToken.None).Result;
				Console.WriteLine(setting == null ? "no such setting" : $"{setting.Section}/{setting.Name} = {setting.Value}");
				return;
			}

			settings.GetAllAsync(CancellationToken.None).Result.ToList().ForEach(x => Console.WriteLine($"  {x.Section}/{x.Name} = {x.Value}"));
			Console.WriteLine($"cloud instance: {settings.GetCloudInstanceAsync(CancellationToken.None).Result}");
			int? maxRate = new GlobalInstanceSettings(settings, log).GetMaxAllowedTargetDataRateMbpsAsync().Result;
			Console.WriteLine($"max allowed target data rate: {(maxRate.HasValue ? maxRate + " Mbps" : "unlimited")}");
			if (rest.Length >= 2)
			{
				Console.WriteLine($"target rate {rest[1]} Mbps throttled to {factory.CreateTargetRateThrottler().ThrottleToMaxAllowedValue(int.Parse(rest[1]))} Mbps");
				factory.CreateTargetRateValidator().Validate(int.Parse(rest[1]), int.Parse(rest[1]));
				Console.WriteLine("minimum rate passes the instance's maximum");
			}
		}

		private static void Lookups(ServiceFactory factory)
		{
			IResourcePoolService pools = factory.CreateResourcePoolService();
			foreach (ResourcePool pool in pools.GetResourcePoolsAsync(CancellationToken.None).Result)
			{
				Console.WriteLine($"pool {pool.ArtifactId} '{pool.Name}'");
				pools.GetResourceServersAsync(pool, CancellationToken.None).Result.ToList().ForEach(x => Console.WriteLine($"  server {x.ArtifactId} '{x.Name}' ({x.ResourceServerType.Name})"));
			}

			factory.CreateResourceServerService().GetFileShareResourceServersAsync(CancellationToken.None).Result.ToList()
				.ForEach(x => Console.WriteLine($"file share server {x.ArtifactId} '{x.Name}' {x.UncPath} aspera: {x.AsperaCredential?.Host}"));
			factory.CreateCredentialService().GetCredentialsAsync(CancellationToken.None).Result.ToList()
				.ForEach(x => Console.WriteLine($"credential {x.ArtifactId} '{x.Name}' ({x.CredentialType})"));
		}

		private static void Login(ServiceFactory factory, RelativityConnectionInfo connection, int workspaceId)
		{
			var configuration = new ClientConfiguration { MaxHttpRetryAttempts = 1 };
			using (IUserManagerService users = factory.CreateUserManagerWebApiService(configuration))
			using (var manager = (RelativityManagerWebApiService)factory.CreateRelativityManagerWebApiService(users, configuration))
			{
				users.Login();
				Console.WriteLine($"logged in, distributed token {users.DistributedToken.Length} characters");
				manager.GetInstanceSettingsAsync(CancellationToken.None).Result.ToList().ForEach(x => Console.WriteLine($"  {x.Section}/{x.Name} = {x.Value}"));
				Console.WriteLine($"cloud instance: {manager.GetCloudInstanceAsync(CancellationToken.None).Result}");
				if (workspaceId > 0)
				{
					Console.WriteLine($"bulk-load share: {manager.GetBcpSharePathAsync(workspaceId, CancellationToken.None).Result}, valid: {manager.ValidateBcpShareAsync(workspaceId, CancellationToken.None).Result}");
					BcpStorageReport report = manager.GetBcpShareStorageReportAsync(workspaceId, CancellationToken.None).Result;
					Console.WriteLine($"drive {report.DriveName}: {report.TotalAvailableBytes} of {report.TotalBytes} bytes free");
				}
			}
		}

		private static void Staging(ServiceFactory factory, string[] rest)
		{
			IFileShareService share = factory.CreateFileShareService(int.Parse(rest[0]));
			if (rest[1] == "delete")
			{
				share.DeleteFilesAsync(rest.Skip(2), CancellationToken.None).Wait();
				Console.WriteLine($"deleted {string.Join(", ", rest.Skip(2))}");
				return;
			}

			var browse = share.BrowseDirectoryAsync(rest[2], 0, 100, 0, CancellationToken.None).Result;
			Console.WriteLine($"{browse.TotalCount} items in {rest[2]}");
			browse.Items.ToList().ForEach(x => Console.WriteLine($"  {x.PathType} {x.Path} {x.Size} bytes"));
		}

		private static int Check(RelativityConnectionInfo connection, ClientConfiguration configuration, ITransferLog log)
		{
			var context = new DiagnosticsContext();
			context.DiagnosticMessage += (s, e) => Console.WriteLine($"  {e.Message}");
			using (var check = new ServerConnectionCheck(connection, configuration, log, context))
			{
				IConnectionCheckResult result = check.ExecConnectionCheckAsync().Result;
				Console.WriteLine($"connection check {(result.IsSuccessful ? "passed" : "failed: " + result.Message)}");
				return result.IsSuccessful ? 0 : 2;
			}
		}

		/// <summary>
		/// Checks the connection to the workspace's default file share: finds the workspace through the REST services,
		/// writes the test file into the share's folder and reads it back.
		/// </summary>
		private sealed class ServerConnectionCheck : ConnectionServiceBase
		{
			private string remoteFile;

			public ServerConnectionCheck(RelativityConnectionInfo connection, ClientConfiguration configuration, ITransferLog log, DiagnosticsContext context)
				: base(connection, configuration, ServiceObjectLocator.GetService<IFileSystemService>(), log, context)
			{
			}

			public override Guid ClientId { get; } = new Guid("6E2B6C3A-2C35-4C47-9F0D-0D2B8E9A1C51");

			public override string ClientDisplayName => "Server";

			protected override async Task RunPreTestsAsync(CancellationToken token)
			{
				string host = this.ConnectionInfo.Host.Host;
				this.AddClientInfoToHealthCheck("HostAliases", string.Join(",", new DnsService().GetAliases(host)));
				this.WriteStatusMessage($"Getting workspace {this.ConnectionInfo.WorkspaceId} from {host}.");
				Workspace workspace = await new ServiceFactory(this.ConnectionInfo, this.Configuration, this.Log).CreateWorkspaceService()
					.GetWorkspaceAsync(this.ConnectionInfo.WorkspaceId, token).ConfigureAwait(false);
				if (string.IsNullOrEmpty(workspace.DefaultFileShareUncPath))
				{
					throw new TransferException($"The workspace {workspace.ArtifactId} has no default file share.");
				}

				this.remoteFile = Path.Combine(workspace.DefaultFileShareUncPath, "ConnectionCheck", this.TempFileId + ".txt");
				this.WriteStatusMessage($"Using file share {workspace.DefaultFileShareUncPath}.");
			}

			protected override Task TestUploadAsync(CancellationToken token)
			{
				this.FileSystemService.CreateDirectory(Path.GetDirectoryName(this.remoteFile));
				this.FileSystemService.CopyFile(this.TempFile, this.remoteFile, true);
				return Task.FromResult(true);
			}

			protected override Task TestDownloadAsync(CancellationToken token)
			{
				string local = Path.Combine(this.GetTempDirectory().Directory, Path.GetFileName(this.remoteFile));
				this.FileSystemService.CopyFile(this.remoteFile, local, true);
				bool same = File.ReadAllText(local) == File.ReadAllText(this.TempFile);
				this.FileSystemService.DeleteFile(this.remoteFile);
				if (!same)
				{
					throw new TransferException("The downloaded test file differs from the uploaded one.");
				}

				this.WriteStatusMessage("The connection check's test file was removed.");
				return Task.FromResult(true);
			}
		}

		/// <summary>The services' log: warnings and errors go to standard error.</summary>
		private sealed class ConsoleErrorLog : ITransferLog
		{
			public bool IsEnabled { get; set; } = true;
			public void Dispose() { }
			public void LogVerbose(string m, params object[] v) { }
			public void LogVerbose(Exception e, string m, params object[] v) { }
			public void LogDebug(string m, params object[] v) { }
			public void LogDebug(Exception e, string m, params object[] v) { }
			public void LogInformation(string m, params object[] v) { }
			public void LogInformation(Exception e, string m, params object[] v) { }
			public void LogWarning(string m, params object[] v) => Console.Error.WriteLine("warning: " + m);
			public void LogWarning(Exception e, string m, params object[] v) => Console.Error.WriteLine("warning: " + m + " " + e?.Message);
			public void LogError(string m, params object[] v) => Console.Error.WriteLine("error: " + m);
			public void LogError(Exception e, string m, params object[] v) => Console.Error.WriteLine("error: " + m + " " + e?.Message);
			public void LogFatal(string m, params object[] v) => Console.Error.WriteLine("fatal: " + m);
			public void LogFatal(Exception e, string m, params object[] v) => Console.Error.WriteLine("fatal: " + m + " " + e?.Message);
		}
	}
}
