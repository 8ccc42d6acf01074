namespace Backend.Tests.RelativityTransferClient
{
	using System;
	using System.IO;
	using System.Linq;
	using Relativity.Transfer;
	using Relativity.Transfer.FileShare;
	using Relativity.Transfer.Http;
	using Relativity.Transfer.Resources;
	using ServerStandIn;
	using Xunit;

	/// <summary>Jobs H1 and X3: the transfer host against the server's stand-in (the clients found by the plug-in service and
	/// chosen by a strategy or by the configuration), then the host's rules.</summary>
	[Collection(PluginSearchCollection.Name)]
	public sealed class RelativityTransferHostTests : IDisposable
	{
		private const int WorkspaceId = 1022000;
		private readonly string root = Path.Combine(Path.GetTempPath(), "host-" + Guid.NewGuid().ToString("N"));
		private readonly StandInServer server;
		private readonly RelativityTransferHost host;

		public RelativityTransferHostTests()
		{
			string files = Path.Combine(this.root, "files");
			Directory.CreateDirectory(Path.Combine(files, "EDDS" + WorkspaceId));
			this.server = StandInFixture.Start(Path.Combine(this.root, "data"), $@"{{
  ""Version"": ""12.3.0.0"",
  ""Users"": [ {{ ""UserName"": ""jsmith"", ""Password"": ""Secret1234"" }} ],
  ""ResourceServers"": [ {{ ""ArtifactID"": 2001, ""Name"": ""files1"", ""ServerType"": {{ ""Name"": ""Fileshare"" }}, ""UNCPath"": ""{files.Replace("\\", "\\\\")}"" }} ],
  ""Workspaces"": [ {{ ""Case Artifact ID"": {WorkspaceId}, ""Name"": ""Demo"", ""Default File Location"": ""files1"", ""FileShareResourceServers"": [ 2001 ], ""SqlResourceServers"": [] }} ]
}}");
			this.host = StandInFixture.Host(this.server, WorkspaceId);
		}

		public void Dispose()
		{
			this.host.Dispose();
			StandInFixture.Stop(this.server);
			Directory.Delete(this.root, true);
		}

		[Fact]
		public void H1_VersionWorkspaceClientsStorageConnectionChecksAndClear()
		{
			this.host.VersionCheckAsync().Wait();
			Assert.Equal("Demo", this.host.GetWorkspaceAsync().Result.Name);
			AggregateException missing = Assert.Throws<AggregateException>(() => this.host.GetWorkspaceAsync(999, default).Result);
			Assert.IsType<TransferException>(missing.InnerException);

			// The default strategy passes over the Aspera client (the workspace has no Aspera credential).
			Assert.Equal(WellKnownTransferClient.FileShare, this.host.CreateClientAsync().Result.Client);
			Assert.Equal(WellKnownTransferClient.Http, this.host.CreateClient(new HttpClientConfiguration()).Client);
			FileStorageSearchResults storage = this.host.CreateFileStorageSearch().SearchAsync(new FileStorageSearchContext { WorkspaceId = WorkspaceId }).Result;
			Assert.Equal("files1", Assert.Single(storage.FileShares).Name);

			IConnectionCheckResult[] checks = this.host.ConnectionChecksAsync(new DiagnosticsConfiguration { MaxHttpRetryAttempts = 1 }).Result.ToArray();
			Assert.True(checks.Single(x => x.ClientId == new Guid(TransferClientConstants.FileShareClientId)).IsSuccessful);
			Assert.True(checks.Single(x => x.ClientId == new Guid(TransferClientConstants.HttpClientId)).IsSuccessful);
			Assert.False(checks.Single(x => x.ClientId == new Guid(TransferClientConstants.AsperaClientId)).IsSuccessful);

			string server = "." + this.server.BaseAddress.ToString().ToUpperInvariant();
			Assert.Contains(TransferCache.Default, x => x.Key.Contains(server));
			this.host.Clear();
			Assert.DoesNotContain(TransferCache.Default, x => x.Key.Contains(server));
		}

		[Fact]
		public void AStrategyPassesOverAClientWhoseSupportCheckFailsAndGivesNullWhenNoneIsLeft()
		{
			// The file share client's diagnostics cannot write into a file share that does not exist.
			var configuration = new FileShareClientConfiguration { FileShareUncPath = Path.Combine(this.root, "nothere"), MaxHttpRetryAttempts = 1 };

			Assert.Equal(WellKnownTransferClient.Http, this.host.CreateClientAsync(configuration, new TransferClientStrategy("FileShare;Http")).Result.Client);
			Assert.Null(this.host.CreateClientAsync(configuration, new TransferClientStrategy("FileShare")).Result);
		}

		[Fact]
		public void AConfigurationNamingNoClientIsRefused()
		{
			ArgumentException e = Assert.Throws<ArgumentException>(() => this.host.CreateClient(new ClientConfiguration()));
			Assert.StartsWith(CoreStrings.ClientIdArgumentExceptionMessage, e.Message);
		}
	}

	/// <summary>
	/// The tests that search for clients through the plug-in service run one after the other: under Mono, MEF's
	/// discovery and metadata views built by several threads at once may crash the process or leave a broken
	/// metadata type in MEF's cache, which fails every later search of the run.
	/// </summary>
	[CollectionDefinition(Name)]
	public sealed class PluginSearchCollection
	{
		public const string Name = "Plug-in search";
	}
}
