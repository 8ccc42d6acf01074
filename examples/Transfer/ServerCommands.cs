// Example of the transfer host (part 017, job H1) and the transfer core's server look-ups (jobs S3-S8) against a
// Relativity instance or the stand-in (stubs/ServerStandIn): every command takes <url> <user> <password> and prints
// what the host or the services return.
namespace TransferExample
{
	using System;
	using System.Linq;
	using System.Threading;
	using Relativity.Transfer;
	using Relativity.Transfer.WebApi;

	/// <summary>
	/// Each command works against one RelativityTransferHost and one ServiceFactory, both built
	/// from the same connection. Run's exit codes are 1 for a usage error, 2 for an error, a failed
	/// check or no client, and 0 otherwise.
	/// </summary>
	public static class ServerCommands
	{
		private const string Usage = @"usage: Transfer.exe <command> <url> <user> <password> ...
  workspace <id>                         the host's version check, the workspace, its file shares and SQL servers, the host's Clear
  storage <workspaceId>|pool:<name>      the host's file storage search (valid and invalid shares)
  client <workspaceId> [<strategy>|<clientId>]   the client the host chooses (strategy: e.g. Aspera;FileShare;Http, the default) or makes for the id
  settings [<section> <name>]            instance settings, cloud flag, max target rate; 'settings ... rate <mbps>' throttles a rate
  lookups                                resource pools and their servers, file share servers, credentials
  login [<workspaceId>]                  legacy WebAPI: log in, read the settings, the workspace's bulk-load share
  kepler [<workspaceId>]                 the same through the legacy import/export services behind the REST API
  staging <fileShareId> list <path> | delete <path>...   staging file operations
  apm <metricName> <count>               submit an APM counter
  check <workspaceId>                    the host's DNS aliases, each client's connection check with diagnostics messages";

		/// <summary>
		/// Expects args[0] to be the command and args[1..3] to be the url, user and password; every
		/// later argument goes to the command in rest, so rest[0] is args[4].
		/// </summary>
		public static int Run(string[] args)
		{
			// Fewer than the command plus its three connection arguments prints the usage and
			// returns 1 before any connection object is built.
			if (args.Length < 4)
			{
				Console.WriteLine(Usage);
				return 1;
			}

			var log = new ConsoleLog(false, true, true, Console.Error);
			var configuration = new ClientConfiguration { MaxHttpRetryAttempts = 1, HttpTimeoutSeconds = 30 };
			// args[4] is tried as a workspace id for every command, whatever that command means by
			// it. A missing or non-numeric value gives -1, as with storage's pool:<name>. Login
			// and kepler test this value for > 0 to skip their workspace part.
			int workspaceId = args.Length > 4 && int.TryParse(args[4], out int id) ? id : -1;
			var connection = new RelativityConnectionInfo(new Uri(args[1]), new BasicAuthenticationCredential(args[2], args[3]), workspaceId);
			var factory = new ServiceFactory(connection, configuration, log);
			// rest holds what follows the password. A command that indexes past its end throws
			// IndexOutOfRangeException, which the catch below prints as an error with exit code 2.
			string[] rest = args.Skip(4).ToArray();
			// The try sits inside the using, so the host is disposed only after the catch has
			// printed any error and the exit code has been chosen.
			using (var host = new RelativityTransferHost(connection, log))
			try
			{
				switch (args[0])
				{
					case "workspace": ShowWorkspace(host, configuration); break;
					case "storage": Storage(host, configuration, rest[0]); break;
					// rest[0] is the workspace id, so rest.Skip(1).FirstOrDefault() is the
					// optional strategy or client id, or null when it is not given. A null client
					// ends with exit code 2.
					case "client": return Client(host, rest.Skip(1).FirstOrDefault()) == null ? 2 : 0;
					case "settings": Settings(factory, log, rest); break;
					case "lookups": Lookups(factory); break;
					case "login": Login(factory, connection, workspaceId); break;
					case "kepler": Kepler(factory, workspaceId); break;
					case "staging": Staging(factory, rest); break;
					// SubmitCountAsync gets the count from long.Parse(rest[1]), so a non-numeric
					// count throws FormatException into the catch.
					case "apm": factory.CreateApmMetricsService().SubmitCountAsync(new ApmMetric { Name = rest[0] }, long.Parse(rest[1])).Wait(); Console.WriteLine($"submitted {rest[0]} = {rest[1]}"); break;
					case "check": return Check(host, connection);
					default: Console.WriteLine(Usage); return 1;
				}

				return 0;
			}
			catch (Exception e)
			{
				// Wait() and Result wrap a task's failure in an AggregateException, so only its
				// first inner exception is printed. Any other exception is printed as it is.
				Exception inner = e is AggregateException aggregate ? aggregate.InnerException : e;
				Console.WriteLine($"error: {inner.GetType().Name}: {inner.Message}");
				return 2;
			}
		}

		/// <summary>
		/// Waits for the version check before any other call. A failed check throws out of Wait(),
		/// so the workspace is not read.
		/// </summary>
		private static void ShowWorkspace(RelativityTransferHost host, ClientConfiguration configuration)
		{
			host.VersionCheckAsync(configuration).Wait();
			Console.WriteLine("version check passed");
			Workspace workspace = host.GetWorkspaceAsync(configuration).Result;
			Console.WriteLine($"workspace {workspace.ArtifactId} '{workspace.Name}', default file share {workspace.DefaultFileShareUncPath}");
			workspace.FileShareResourceServers.ToList().ForEach(x => Console.WriteLine($"  file share {x.ArtifactId} '{x.Name}' {x.UncPath}"));
			workspace.SqlResourceServers.ToList().ForEach(x => Console.WriteLine($"  sql server {x.ArtifactId} '{x.Name}' ({x.ResourceServerType.Name}) bcp {x.BcpPath}"));
			// Counts the default TransferCache before host.Clear and again after it, so the
			// printed pair shows how many entries Clear removed.
			long cached = TransferCache.Default.GetCount();
			host.Clear();
			Console.WriteLine($"cached look-ups: {cached}, after the host's Clear: {TransferCache.Default.GetCount()}");
		}

		private static void Storage(RelativityTransferHost host, ClientConfiguration configuration, string target)
		{
			// A target that starts with the ordinal prefix "pool:" searches by resource pool name,
			// taking the text after those 5 characters, so "pool:Default" gives "Default". Any
			// other target must parse as a workspace id, or int.Parse throws FormatException.
			var context = target.StartsWith("pool:", StringComparison.Ordinal)
				? new FileStorageSearchContext { ResourcePoolName = target.Substring(5) }
				: new FileStorageSearchContext { WorkspaceId = int.Parse(target) };
			FileStorageSearchResults results = host.CreateFileStorageSearch(configuration).SearchAsync(context).Result;
			Console.WriteLine($"cloud instance: {results.CloudInstance}");
			results.FileShares.ToList().ForEach(x => Console.WriteLine($"  file share {x.ArtifactId} '{x.Name}' {x.Url}"));
			results.InvalidFileShares.ToList().ForEach(x => Console.WriteLine($"  invalid file share {x.ArtifactId} '{x.Name}': {x.Error}"));
			results.BulkLoadFileShares.ToList().ForEach(x => Console.WriteLine($"  bulk-load share {x.ArtifactId} '{x.Name}' {x.Url}"));
			results.InvalidBulkLoadFileShare.ToList().ForEach(x => Console.WriteLine($"  invalid bulk-load share {x.ArtifactId} '{x.Name}': {x.Error}"));
		}

		/// <summary>
		/// rest[0] and rest[1] pick the mode. A section and a name read one setting. "rate
		/// &lt;mbps&gt;", or fewer than two words, lists all the settings first. With "rate", it
		/// then throttles and validates the rate.
		/// </summary>
		private static void Settings(ServiceFactory factory, ITransferLog log, string[] rest)
		{
			IInstanceSettingService settings = factory.CreateInstanceSettingService();
			// The word "rate" is excluded here so that "settings ... rate 500" reaches the listing
			// and then the throttle step, instead of asking for a setting named 500 in a section
			// called rate.
			if (rest.Length >= 2 && rest[0] != "rate")
			{
				InstanceSetting setting = settings.GetSingleAsync(rest[0], rest[1], CancellationToken.None).Result;
				Console.WriteLine(setting == null ? "no such setting" : $"{setting.Section}/{setting.Name} = {setting.Value}");
				return;
			}

			settings.GetAllAsync(CancellationToken.None).Result.ToList().ForEach(x => Console.WriteLine($"  {x.Section}/{x.Name} = {x.Value}"));
			Console.WriteLine($"cloud instance: {settings.GetCloudInstanceAsync(CancellationToken.None).Result}");
			// A null maximum is printed as "unlimited"; any value is printed in Mbps.
			int? maxRate = new GlobalInstanceSettings(settings, log).GetMaxAllowedTargetDataRateMbpsAsync().Result;
			Console.WriteLine($"max allowed target data rate: {(maxRate.HasValue ? maxRate + " Mbps" : "unlimited")}");
			// Reached with two or more words only when rest[0] is "rate", because the
			// single-setting branch returned for every other first word.
			if (rest.Length >= 2)
			{
				Console.WriteLine($"target rate {rest[1]} Mbps throttled to {factory.CreateTargetRateThrottler().ThrottleToMaxAllowedValue(int.Parse(rest[1]))} Mbps");
				// The same parsed rate is passed as both arguments. When Validate throws, the
				// catch in Run reports it, and the following line is not printed.
				factory.CreateTargetRateValidator().Validate(int.Parse(rest[1]), int.Parse(rest[1]));
				Console.WriteLine("minimum rate passes the instance's maximum");
			}
		}

		/// <summary>
		/// Prints each resource pool followed by its servers, which costs one extra server look-up
		/// per pool. Then it prints all file share servers and all credentials.
		/// </summary>
		private static void Lookups(ServiceFactory factory)
		{
			IResourcePoolService pools = factory.CreateResourcePoolService();
			foreach (ResourcePool pool in pools.GetResourcePoolsAsync(CancellationToken.None).Result)
			{
				Console.WriteLine($"pool {pool.ArtifactId} '{pool.Name}'");
				pools.GetResourceServersAsync(pool, CancellationToken.None).Result.ToList().ForEach(x => Console.WriteLine($"  server {x.ArtifactId} '{x.Name}' ({x.ResourceServerType.Name})"));
			}

			// AsperaCredential?.Host prints an empty value for a share that has no Aspera
			// credential, instead of throwing.
			factory.CreateResourceServerService().GetFileShareResourceServersAsync(CancellationToken.None).Result.ToList()
				.ForEach(x => Console.WriteLine($"file share server {x.ArtifactId} '{x.Name}' {x.UncPath} aspera: {x.AsperaCredential?.Host}"));
			factory.CreateCredentialService().GetCredentialsAsync(CancellationToken.None).Result.ToList()
				.ForEach(x => Console.WriteLine($"credential {x.ArtifactId} '{x.Name}' ({x.CredentialType})"));
		}

		private static void Login(ServiceFactory factory, RelativityConnectionInfo connection, int workspaceId)
		{
			// This configuration has its own single HTTP attempt and leaves HttpTimeoutSeconds
			// unset, unlike the one Run builds.
			var configuration = new ClientConfiguration { MaxHttpRetryAttempts = 1 };
			// The manager is created from the user service, and the nested usings dispose it
			// before the user service. The cast throws InvalidCastException if the factory returns
			// another implementation.
			using (IUserManagerService users = factory.CreateUserManagerWebApiService(configuration))
			using (var manager = (RelativityManagerWebApiService)factory.CreateRelativityManagerWebApiService(users, configuration))
			{
				// Login runs before any manager call here. The distributed token's length is
				// printed instead of the token itself.
				users.Login();
				Console.WriteLine($"logged in, distributed token {users.DistributedToken.Length} characters");
				manager.GetInstanceSettingsAsync(CancellationToken.None).Result.ToList().ForEach(x => Console.WriteLine($"  {x.Section}/{x.Name} = {x.Value}"));
				Console.WriteLine($"cloud instance: {manager.GetCloudInstanceAsync(CancellationToken.None).Result}");
				// workspaceId is -1 when args[4] is missing or not numeric, which skips the
				// bulk-load share path, the validation and the storage report.
				if (workspaceId > 0)
				{
					Console.WriteLine($"bulk-load share: {manager.GetBcpSharePathAsync(workspaceId, CancellationToken.None).Result}, valid: {manager.ValidateBcpShareAsync(workspaceId, CancellationToken.None).Result}");
					BcpStorageReport report = manager.GetBcpShareStorageReportAsync(workspaceId, CancellationToken.None).Result;
					Console.WriteLine($"drive {report.DriveName}: {report.TotalAvailableBytes} of {report.TotalBytes} bytes free");
				}
			}
		}

		private static void Kepler(ServiceFactory factory, int workspaceId)
		{
			// Unlike Login, no explicit Login() call is made here before the manager reads the
			// instance settings.
			using (IUserManagerService users = factory.CreateUserManagerService())
			using (IRelativityManagerService manager = factory.CreateRelativityManagerService(users))
			{
				manager.GetInstanceSettingsAsync(CancellationToken.None).Result.ToList().ForEach(x => Console.WriteLine($"  {x.Section}/{x.Name} = {x.Value}"));
				Console.WriteLine($"cloud instance: {manager.GetCloudInstanceAsync(CancellationToken.None).Result}");
				if (workspaceId > 0)
				{
					Console.WriteLine($"bulk-load share: {manager.GetBcpSharePathAsync(workspaceId, CancellationToken.None).Result}");
				}
			}
		}

		/// <summary>
		/// rest[0] is the file share id. A second word of "delete" deletes every following path,
		/// and any other second word lists the directory rest[2].
		/// </summary>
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

		/// <summary>
		/// A client by the strategy's candidates (the first whose support check passes; the log's warnings, on the error
		/// output, tell why one is passed over), or by its client identifier.
		/// </summary>
		private static ITransferClient Client(RelativityTransferHost host, string choice)
		{
			var configuration = new ClientConfiguration { MaxHttpRetryAttempts = 1, HttpTimeoutSeconds = 30 };
			// Guid.TryParse fails on null and on strategy text such as Aspera;FileShare;Http, so
			// only a well-formed GUID takes this branch and sets the client id.
			if (Guid.TryParse(choice, out Guid id))
			{
				configuration.ClientId = id;
				return Clients.Create(host, configuration);
			}

			// A null choice uses the default strategy. Any other text is handed to
			// TransferClientStrategy as the list of candidate clients.
			ITransferClientStrategy strategy = choice == null ? TransferClientStrategies.DefaultStrategy : new TransferClientStrategy(choice);
			// The label passed with the result names the strategy text, or "the default strategy"
			// when none was given.
			return Clients.Print(host.CreateClientAsync(configuration, strategy).Result, choice ?? "the default strategy");
		}

		/// <summary>
		/// The host's DNS aliases, then each installed client's connection check (the file share client's: a test
		/// file into a folder beside the workspace's file share and back; the HTTP client's: through the file services).
		/// </summary>
		private static int Check(RelativityTransferHost host, RelativityConnectionInfo connection)
		{
			Console.WriteLine($"host {connection.Host.Host} aliases: {string.Join(",", new DnsService().GetAliases(connection.Host.Host))}");
			var context = new DiagnosticsContext();
			// Messages are printed as the checks raise them, so each check's diagnostics appear
			// before the result lines. Those result lines are printed only after Result has
			// returned every check.
			context.DiagnosticMessage += (s, e) => Console.WriteLine($"  {e.Message}");
			var diagnostics = new DiagnosticsConfiguration(context) { MaxHttpRetryAttempts = 1, HttpTimeoutSeconds = 30 };
			bool passed = true;
			foreach (IConnectionCheckResult result in host.ConnectionChecksAsync(diagnostics).Result)
			{
				Console.WriteLine($"client {result.ClientId}: connection check {(result.IsSuccessful ? "passed" : "failed: " + result.Message)}");
				// Any single failed check makes the command return 2. An empty result list leaves
				// passed true and returns 0.
				passed &= result.IsSuccessful;
			}

			return passed ? 0 : 2;
		}
	}
}
