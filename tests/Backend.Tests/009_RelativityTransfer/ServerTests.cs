/*
 * Drives the transfer library's server-facing services against a StandInServer started in-process
 * for each test over a fresh temp folder holding instance.json, a share tree and a bulk-load
 * folder. The constructor creates the folders and two small files, builds the instance as a
 * JObject, saves it and only then starts the server. Tests that need other server data edit
 * this.instance and call SaveInstance again, and the later calls in the same test see the change;
 * other tests map extra routes on the server. Connection, Configuration and Factory build clients
 * aimed at that server, with the right password or a wrong one. Dispose stops the server before
 * deleting the folder.
 */
namespace Backend.Tests.RelativityTransfer
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Net;
	using System.Net.Http;
	using System.Threading;
	using System.Threading.Tasks;
	using Newtonsoft.Json;
	using Newtonsoft.Json.Linq;
	using Relativity.Transfer;
	using Relativity.Transfer.Dto;
	using Relativity.Transfer.FileShare;
	using Relativity.Transfer.Kepler;
	using Relativity.Transfer.WebApi;
	using ServerStandIn;
	using Xunit;

	/// <summary>
	/// Jobs S3-S8 and the rules under them, against the web-service server's stand-in started in-process over an
	/// instance.json with one workspace (1015), two file shares and a SQL server. The cloud instance's test adds a
	/// pattern to GlobalSettings: the class runs apart from all others.
	/// </summary>
	[Collection(RunApartCollection.Name)]
	public sealed class ServerTests : IDisposable
	{
		/// <summary>
		/// The only user in the instance; Connection and Factory use these by default, and passing
		/// "wrong" as the password gives the 401 cases.
		/// </summary>
		private const string User = "jsmith@example.com";
		private const string Password = "Secret1234";

		/// <summary>
		/// xUnit makes a new class instance per test, so each test gets its own folder,
		/// instance.json and server.
		/// </summary>
		private readonly string folder = Path.Combine(Path.GetTempPath(), "server-" + Guid.NewGuid().ToString("N"));
		private readonly StandInServer server;
		/// <summary>
		/// Shared by every factory and service a test builds, so tests can search its Messages for
		/// what the library logged.
		/// </summary>
		private readonly ListLog log = new ListLog();
		/// <summary>
		/// Kept in memory so a test can change one value and rewrite the whole file with
		/// SaveInstance.
		/// </summary>
		private readonly JObject instance;

		public ServerTests()
		{
			// The share tree gives S6 its numbers: Temp holds a.txt (5 bytes) and the share root
			// holds b.txt (6 bytes), so the root has 2 files, 1 folder and 11 bytes.
			Directory.CreateDirectory(Path.Combine(this.folder, "shares", "T001", "Files", "Temp"));
			Directory.CreateDirectory(Path.Combine(this.folder, "shares", "files2"));
			Directory.CreateDirectory(Path.Combine(this.folder, "bcp"));
			File.WriteAllText(Path.Combine(this.folder, "shares", "T001", "Files", "Temp", "a.txt"), "hello");
			File.WriteAllText(Path.Combine(this.folder, "shares", "T001", "Files", "b.txt"), "world!");
			// The tests index InstanceSettings by position (0 is CloudInstance, 1 is the target
			// rate), so the order matters. Only Files1.T001 carries a transfer credential, which
			// is what makes Files2.T001 invalid on a cloud instance. UNCPath and BCPPath are
			// relative, and the tests expect them back joined to the temp folder.
			this.instance = JObject.FromObject(new
			{
				Users = new[] { new { UserName = User, Password } },
				InstanceSettings = new[]
				{
					Setting(1, "Relativity.Core", "CloudInstance", "False"),
					Setting(2, "Relativity.DataTransfer", "TapiMaxAllowedTargetDataRateMbps", "100")
				},
				Credentials = new[]
				{
					JObject.FromObject(new
					{
						ArtifactID = 3001, Name = "Aspera T001", CredentialType = new { ArtifactID = 1, Name = "Aspera" },
						SecretValues = new Dictionary<string, string> { ["accountName"] = "xfer", ["accountPassword"] = "p", ["url"] = "https://aspera.example.com:9092" }
					})
				},
				ResourcePools = new[] { new { ArtifactID = 1001, Name = "Default", ResourceServers = new[] { 2001, 2002, 2003 } } },
				ResourceServers = new object[]
				{
					new { ArtifactID = 2001, Name = "Files1.T001", ServerType = new { ArtifactID = 1, Name = "Fileshare" }, UNCPath = "shares/T001/Files", AsperaCredentialID = 3001 },
					new { ArtifactID = 2002, Name = "Files2.T001", ServerType = new { ArtifactID = 1, Name = "Fileshare" }, UNCPath = "shares/files2" },
					new { ArtifactID = 2003, Name = "Sql1.T001", ServerType = new { ArtifactID = 2, Name = "SQL - Primary" }, BCPPath = "bcp", Version = "15.0" }
				},
				Workspaces = new[]
				{
					JObject.FromObject(new Dictionary<string, object>
					{
						["Case Artifact ID"] = 1015, ["Name"] = "Salt v Pepper", ["Default File Location"] = "Files1.T001",
						["FileShareResourceServers"] = new[] { 2001, 2002 }, ["SqlResourceServers"] = new[] { 2003 }
					})
				}
			});
			// The file has to exist before StandInFixture.Start, which is handed the folder.
			this.SaveInstance();
			this.server = StandInFixture.Start(this.folder);
		}

		/// <summary>
		/// Root of file share 2001, which is the workspace's default location and the first share
		/// returned for it.
		/// </summary>
		private string Share => Path.Combine(this.folder, "shares", "T001", "Files");

		public void Dispose()
		{
			// The server is stopped first because it works over this folder.
			StandInFixture.Stop(this.server);
			Directory.Delete(this.folder, true);
		}

		[Fact]
		public async Task S3_WorkspaceFileStorage_GivesItsFileSharesAndBulkLoadShare_AndAnUnknownWorkspaceFails()
		{
			// Shares come back in the workspace's FileShareResourceServers order (2001, then
			// 2002), and the one SQL server's BCPPath becomes the bulk-load share.
			FileStorageSearchResults results = await new FileStorageSearch(this.Connection(), this.Configuration(), this.log).SearchAsync(new FileStorageSearchContext { WorkspaceId = 1015 });

			Assert.False(results.CloudInstance);
			Assert.Equal(new[] { "Files1.T001", "Files2.T001" }, results.FileShares.Select(x => x.Name));
			Assert.Equal(this.Share, results.FileShares.First().Url);
			Assert.Equal(Path.Combine(this.folder, "bcp"), results.BulkLoadFileShares.Single().Url);
			Workspace workspace = await this.Factory().CreateWorkspaceService().GetWorkspaceAsync(1015, CancellationToken.None);
			Assert.Equal(this.Share, workspace.DefaultFileShareUncPath);
			// Workspace 999 is not in the instance; the test expects this exact message.
			var missing = await Assert.ThrowsAsync<TransferException>(() => this.Factory().CreateWorkspaceService().GetWorkspaceAsync(999, CancellationToken.None));
			Assert.Equal("Workspace does not exist.", missing.Message);
		}

		[Fact]
		public async Task S4_ServerLookUps_PoolsServersCredentialsSettingsAndTargetRates_AndBadCredentialsFailFatally()
		{
			ServiceFactory factory = this.Factory();
			IResourcePoolService pools = factory.CreateResourcePoolService();
			ResourcePool pool = await pools.GetResourcePoolAsync("Default", CancellationToken.None);
			IEnumerable<ResourceServer> servers = await pools.GetResourceServersAsync(pool, CancellationToken.None);
			IEnumerable<FileShareResourceServer> shares = await factory.CreateResourceServerService().GetFileShareResourceServersAsync(CancellationToken.None);
			// The condition string selects the SQL server by its artifact ID, 2003.
			IEnumerable<SqlResourceServer> sql = await factory.CreateResourceServerService().GetSqlResourceServersAsync("('ArtifactID' IN [2003])", CancellationToken.None);
			Credential credential = (await factory.CreateCredentialService().GetCredentialsAsync(CancellationToken.None)).Single();
			IInstanceSettingService settings = factory.CreateInstanceSettingService();

			Assert.Equal(new[] { "Files1.T001", "Files2.T001", "Sql1.T001" }, servers.Select(x => x.Name));
			Assert.Equal(new[] { 2001, 2002 }, shares.Select(x => x.ArtifactId));
			Assert.Equal(ResourceServerType.SqlPrimaryResourceServerType, sql.Single().ResourceServerType.Name);
			Assert.Equal(("Aspera T001", "https://aspera.example.com:9092"), (credential.Name, credential.GetSecretValue("url")));
			// Two is the number of settings in the instance.
			Assert.Equal(2, (await settings.GetAllAsync(CancellationToken.None)).Count());
			Assert.False(await settings.GetCloudInstanceAsync(CancellationToken.None));
			Assert.Equal(100, await new GlobalInstanceSettings(settings, this.log).GetMaxAllowedTargetDataRateMbpsAsync());
			// A request for 500 is cut down to the instance's limit of 100.
			Assert.Equal(100, factory.CreateTargetRateThrottler().ThrottleToMaxAllowedValue(500));
			// 150 is above the limit of 100; the test expects the validator to throw.
			Assert.Throws<ArgumentOutOfRangeException>(() => factory.CreateTargetRateValidator().Validate(150, 150));

			// A wrong password must end with a fatal TransferException that carries the 401
			// status, so it is not retried.
			var denied = await Assert.ThrowsAsync<TransferException>(() => this.Factory("wrong").CreateResourcePoolService().GetResourcePoolsAsync(CancellationToken.None));
			Assert.True(denied.Fatal);
			Assert.Contains("401", denied.Message);
		}

		[Fact]
		public async Task S5_ApmMetrics_CountAndTimerAreRecordedByTheServer_AndBadCredentialsFailFatally()
		{
			IApmMetricsService apm = this.Factory().CreateApmMetricsService();
			var metric = new ApmMetric { Name = "Transfer.Test" };
			metric.CustomData["Client"] = "Http";

			await apm.SubmitCountAsync(metric, 3);
			await apm.SubmitTimerAsync(metric, 12.5);

			JObject[] recorded = File.ReadAllLines(Path.Combine(this.folder, "apm-metrics.jsonl")).Select(JObject.Parse).ToArray();
			Assert.Equal(("Transfer.Test", "Http", 3L), ((string)recorded[0]["metric"]["Name"], (string)recorded[0]["metric"]["CustomData"]["Client"], (long)recorded[0]["count"]));
			Assert.Equal(12.5, (double)recorded[1]["milliseconds"]);
			var denied = await Assert.ThrowsAsync<TransferException>(() => this.Factory("wrong").CreateApmMetricsService().SubmitCountAsync(metric, 3));
			Assert.True(denied.Fatal);
		}

		[Fact]
		public async Task S6_StagingShare_ListsAndDeletesFiles_AndAMissingFolderFails()
		{
			// 2001 is the artifact ID of the first file share; paths below are relative to its
			// root and use backslashes.
			IFileShareService share = this.Factory().CreateFileShareService(2001);

			BrowseDirectoryResponseDto root = await share.BrowseDirectoryAsync("\\", 0, 100, 0, CancellationToken.None);
			QueryPropertiesResponseDto properties = await share.GetItemAttributesAsync("\\", CancellationToken.None);
			Assert.Equal(new[] { "\\Temp", "\\b.txt" }, root.Items.Select(x => x.Path));
			// 2 files (a.txt, b.txt), 1 folder (Temp), 5 + 6 = 11 bytes.
			Assert.Equal((2L, 1L, 11L), (properties.TotalFiles, properties.TotalFolders, properties.TotalSize));
			Assert.True(await share.ItemExistsAsync("\\Temp\\a.txt", CancellationToken.None));
			Assert.False(await share.DirectoryEmptyAsync("\\Temp", CancellationToken.None));

			// Removing Temp's only file is what turns DirectoryEmptyAsync from false to true.
			await share.DeleteFilesAsync(new[] { "\\Temp\\a.txt" }, CancellationToken.None);

			Assert.False(File.Exists(Path.Combine(this.Share, "Temp", "a.txt")));
			Assert.True(await share.DirectoryEmptyAsync("\\Temp", CancellationToken.None));
			// A folder that does not exist must raise FileShareException rather than return an
			// empty listing.
			var missing = await Assert.ThrowsAsync<FileShareException>(() => share.BrowseDirectoryAsync("\\Nope", 0, 100, 0, CancellationToken.None));
			Assert.Contains("does not exist", missing.Message);
		}

		[Fact]
		public async Task S6_StagingShare_FailsToDeleteAMissingFile()
		{
			IFileShareService share = this.Factory().CreateFileShareService(2001);

			// Deleting a file that is not there fails, and the message names the file.
			var missing = await Assert.ThrowsAsync<FileShareException>(() => share.DeleteFilesAsync(new[] { "\\Temp\\nope.txt" }, CancellationToken.None));
			Assert.Contains("nope.txt", missing.Message);
		}

		[Fact]
		public async Task S7_LegacyWebApi_LogsInAndReadsSettingsAndTheBulkLoadShare_AndABadPasswordFails()
		{
			ServiceFactory factory = this.Factory();
			// No HTTP retries, so the explicit Login below has to come before the other calls, and
			// a bad password fails on its first attempt.
			var configuration = new ClientConfiguration { MaxHttpRetryAttempts = 0 };
			using (IUserManagerService users = factory.CreateUserManagerWebApiService(configuration))
			using (var manager = (RelativityManagerWebApiService)factory.CreateRelativityManagerWebApiService(users, configuration))
			{
				users.Login();
				IEnumerable<InstanceSetting> settings = await manager.GetInstanceSettingsAsync(CancellationToken.None);
				BcpStorageReport report = await manager.GetBcpShareStorageReportAsync(1015, CancellationToken.None);

				Assert.False(string.IsNullOrEmpty(users.DistributedToken));
				Assert.Equal("100", settings.Single(x => x.Name == "TapiMaxAllowedTargetDataRateMbps").Value);
				Assert.Equal(Path.Combine(this.folder, "bcp"), await manager.GetBcpSharePathAsync(1015, CancellationToken.None));
				Assert.True(await manager.ValidateBcpShareAsync(1015, CancellationToken.None));
				// The report is only checked for consistency: some total, and available space no
				// larger than it.
				Assert.True(report.TotalBytes > 0 && report.TotalAvailableBytes <= report.TotalBytes);
			}

			using (IUserManagerService users = this.Factory("wrong").CreateUserManagerWebApiService(new ClientConfiguration { MaxHttpRetryAttempts = 0 }))
			{
				// A refused login surfaces as InvalidOperationException, not TransferException.
				Assert.Throws<InvalidOperationException>(() => users.Login());
			}
		}

		[Fact]
		public async Task LegacyWebApi_LogsInAgainAndRetries_WhenTheServerAsksForANewLogin()
		{
			// One retry is enough for the refused first call plus the retry that follows the new
			// login.
			var configuration = new ClientConfiguration { MaxHttpRetryAttempts = 1 };
			using (IUserManagerService users = this.Factory().CreateUserManagerWebApiService(configuration))
			using (IRelativityManagerService manager = this.Factory().CreateRelativityManagerWebApiService(users, configuration))
			{
				// No login yet: the first call is refused, and the retry runs after logging in.
				Assert.Equal(2, (await manager.GetInstanceSettingsAsync(CancellationToken.None)).Count());
				Assert.False(string.IsNullOrEmpty(users.DistributedToken));
			}
		}

		[Fact]
		public async Task S7_LegacyServicesThroughTheProxy_ReadSettingsAndTheBulkLoadShare()
		{
			// The same legacy reads, made through the connection-based service instead of the web
			// API login.
			using (var manager = new RelativityManagerKeplerService(this.Connection(), this.Configuration(), this.log))
			{
				Assert.False(await manager.GetCloudInstanceAsync(CancellationToken.None));
				Assert.Equal(Path.Combine(this.folder, "bcp"), await manager.GetBcpSharePathAsync(1015, CancellationToken.None));
			}
		}

		[Fact]
		public async Task S8_ConnectionCheck_PassesThroughTheWorkspaceShare_AndFailsWithBadCredentials()
		{
			// Diagnostic messages are gathered across both checks, since they share one context.
			var messages = new List<string>();
			var context = new DiagnosticsContext();
			context.DiagnosticMessage += (s, e) => messages.Add(e.Message);
			IConnectionCheckResult passed, failed;
			// The workspace's file share, once found, is cached per host: the bad credentials go first.
			using (var check = new FileShareConnectionService(this.Connection("wrong"), this.Configuration(), ServiceObjectLocator.GetService<IFileSystemService>(), this.log, context))
			{
				failed = await check.ExecConnectionCheckAsync();
			}

			using (var check = new FileShareConnectionService(this.Connection(), this.Configuration(), ServiceObjectLocator.GetService<IFileSystemService>(), this.log, context))
			{
				passed = await check.ExecConnectionCheckAsync();
			}

			Assert.True(passed.IsSuccessful, passed.Message);
			// The successful check must report creating its temporary file in the workspace's
			// default share.
			Assert.Contains(messages, x => x.Contains("Created the temporary file " + this.Share));
			// Temp is the only folder in the share root afterwards, so the check leaves no folder
			// behind.
			Assert.Equal(new[] { "Temp" }, Directory.GetDirectories(this.Share).Select(Path.GetFileName));
			Assert.False(failed.IsSuccessful);
			// The failed check's message carries the 401 status.
			Assert.Contains("401", failed.Message);
		}

		[Fact]
		public async Task RestClient_RetriesTransientErrors_ButNotFatalStatusCodes()
		{
			int calls = 0, fatalCalls = 0;
			// ++calls < 3 gives 503 on calls 1 and 2 and 200 on call 3.
			this.server.Map("POST", "/flaky", c => StandInServer.Reply(c, ++calls < 3 ? 503 : 200, "{\"Success\":true}"));
			this.server.Map("POST", "/gone", c =>
			{
				fatalCalls++;
				StandInServer.Reply(c, 404, "{}");
			});
			// Built directly over the connection, with no ServiceFactory in between.
			var client = new RestClient(new HttpConnectionInfo(this.Connection()), this.log, 30, 3);

			QueryResultSetDto<ResourcePoolDto> result = await client.RequestPostAsync<QueryResultSetDto<ResourcePoolDto>>("/flaky", "{}", n => TimeSpan.FromMilliseconds(10), (e, t, c) => { }, code => "flaky", code => "failed", CancellationToken.None);
			var fatal = await Assert.ThrowsAsync<TransferException>(() => client.RequestPostAsync<QueryResultSetDto<ResourcePoolDto>>("/gone", "{}", n => TimeSpan.FromMilliseconds(10), (e, t, c) => { }, code => "gone", code => "failed", CancellationToken.None));

			// Three calls means both 503s were retried. A 404 gets one call and a fatal exception.
			Assert.Equal((3, true), (calls, result.Success));
			Assert.Equal((1, true), (fatalCalls, fatal.Fatal));
		}

		[Fact]
		public async Task RestClient_FailsAtOnce_OnAFatalWebExceptionStatus()
		{
			// Under .NET Framework a server certificate that is not trusted ends the send with an HttpRequestException
			// over a WebException (TrustFailure); Mono's handler gives none, so the request's error text raises it.
			int calls = 0, retries = 0;
			// This route always answers 503, which would otherwise be retried; the error-message
			// callback throws the TrustFailure instead.
			this.server.Map("POST", "/untrusted", c =>
			{
				calls++;
				StandInServer.Reply(c, 503, "{}");
			});
			var client = new RestClient(new HttpConnectionInfo(this.Connection()), this.log, 30, 3);

			var fatal = await Assert.ThrowsAsync<TransferException>(() => client.RequestJsonPostAsync("/untrusted", "{}", n => TimeSpan.FromMilliseconds(10), (e, t, c) => retries++, code => "untrusted", code => throw new HttpRequestException("send failed", new WebException("trust", WebExceptionStatus.TrustFailure)), CancellationToken.None));

			// One call and no retry callback: the TrustFailure stops the request at once and marks
			// the exception fatal.
			Assert.Equal((1, 0, true), (calls, retries, fatal.Fatal));
			// The trust-failure resource text ends the exception message.
			Assert.EndsWith(Relativity.Transfer.Resources.CoreStrings.WebExceptionTrustFailureMessage, fatal.Message);
		}

		[Fact]
		public async Task InstanceSettingsConfiguration_FallsBackToTheLegacyWebApi_WhenTheRestEndpointIsMissing()
		{
			// Turning off the REST endpoint forces the web API path. Setting CloudInstance to
			// "True" makes the fallback's answer differ from the default false.
			this.instance["HasTapiConfigurationEndpoint"] = false;
			this.instance["InstanceSettings"][0]["Value"] = "True";
			this.SaveInstance();

			bool cloud = await this.Factory().CreateInstanceSettingsConfigurationService().GetIsCloudInstanceAsync(CancellationToken.None);

			Assert.True(cloud);
			// The fallback is also visible in the log.
			Assert.Contains(this.log.Messages, x => x.Contains("Using WebAPI fallback"));
		}

		[Fact]
		public async Task InstanceSettings_RatesParseAsWholeNumbers_AndTheConfigurationIsCachedPerHost()
		{
			IInstanceSettingService settings = this.Factory().CreateInstanceSettingService();
			var global = new GlobalInstanceSettings(settings, this.log);
			// This first read caches the configuration for the host.
			Assert.Equal(100u, await this.Factory().CreateInstanceSettingsConfigurationService().GetMaxAllowedTargetDataRateMbpsAsync(CancellationToken.None));

			// A rate of "100.5" is not a whole number, so GlobalInstanceSettings gives null.
			this.instance["InstanceSettings"][1]["Value"] = "100.5";
			this.SaveInstance();
			Assert.Null(await global.GetMaxAllowedTargetDataRateMbpsAsync());
			// The configuration service still answers 100 from its per-host cache, not from the
			// changed file.
			Assert.Equal(100u, await this.Factory().CreateInstanceSettingsConfigurationService().GetMaxAllowedTargetDataRateMbpsAsync(CancellationToken.None));

			// "yes" is not read as true, so the cloud flag stays false.
			this.instance["InstanceSettings"][0]["Value"] = "yes";
			this.SaveInstance();
			Assert.False(await settings.GetCloudInstanceAsync(CancellationToken.None));
		}

		[Fact]
		public async Task FileStorageSearch_OnACloudInstance_KeepsOnlySharesWithATransferCredential()
		{
			// Cloud mode is what makes the search check each share for a transfer credential.
			this.instance["InstanceSettings"][0]["Value"] = "True";
			this.SaveInstance();
			// Files1.T001 matches, with group 1 = "1" (the share number) and group 2 = "T001" (the
			// tenant).
			const string CloudNames = @"^[A-Za-z]+(\d+)\.(T\d+)$";
			// GlobalSettings.Instance is process-wide, so the pattern is removed in finally even
			// when an assertion fails.
			GlobalSettings.Instance.CloudFileShareRegexPatterns.Add(CloudNames);
			try
			{
				// Searched by pool name, which brings in every share in the Default pool.
				FileStorageSearchResults results = await new FileStorageSearch(this.Connection(), this.Configuration(), this.log).SearchAsync(new FileStorageSearchContext { ResourcePoolName = "Default" });

				RelativityFileShare valid = results.FileShares.Single();
				RelativityFileShare invalid = results.InvalidFileShares.Single();
				Assert.True(results.CloudInstance);
				// DocRoot is the share path cut before its Files folder with a trailing "/", and
				// the credential's url becomes the host.
				Assert.Equal((1, "T001", Path.Combine(this.folder, "shares", "T001") + "/", "https://aspera.example.com:9092/"), (valid.Number, valid.TenantId, valid.DocRoot, valid.AsperaCredential.Host.ToString()));
				// Files2.T001 has no AsperaCredentialID, so it is listed as invalid with this
				// error.
				Assert.Equal((2, Relativity.Transfer.Resources.CoreStrings.FileShareTransferCredentialDoesNotExistErrorMessage), (invalid.Number, invalid.Error));
			}
			finally
			{
				GlobalSettings.Instance.CloudFileShareRegexPatterns.Remove(CloudNames);
			}
		}

		[Fact]
		public void FileShareDocRoot_EndsBeforeTheFirstFilesFolder()
		{
			// Everything from the first \Files\ on is dropped and backslashes become forward
			// slashes: \\files1\T001\Files\… gives //files1/T001/.
			Assert.Equal("//files1/T001/", UncPathToDocRootConverter.Convert(@"\\files1\T001\Files\EDDS1015\Files\a.pdf"));
		}

		/// <summary>
		/// Builds one InstanceSettings entry in the shape the instance file uses.
		/// </summary>
		private static JObject Setting(int id, string section, string name, string value)
		{
			return JObject.FromObject(new { ArtifactID = id, Section = section, Name = name, Value = value });
		}

		private void SaveInstance()
		{
			// Overwrites instance.json with the current in-memory instance; call it after every
			// change to this.instance.
			File.WriteAllText(Path.Combine(this.folder, "instance.json"), this.instance.ToString(Formatting.Indented));
		}

		private RelativityConnectionInfo Connection(string password = Password)
		{
			// Workspace 1015 is the connection's workspace, the only one in the instance.
			return new RelativityConnectionInfo(this.server.BaseAddress, new BasicAuthenticationCredential(User, password), 1015);
		}

		private ClientConfiguration Configuration()
		{
			// One HTTP retry and a 30-second timeout for every service built through Factory or
			// Connection.
			return new ClientConfiguration { MaxHttpRetryAttempts = 1, HttpTimeoutSeconds = 30 };
		}

		private ServiceFactory Factory(string password = Password)
		{
			return new ServiceFactory(this.Connection(password), this.Configuration(), this.log);
		}
	}
}
