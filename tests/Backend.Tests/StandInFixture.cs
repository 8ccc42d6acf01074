namespace Backend.Tests
{
	using System;
	using System.IO;
	using System.Linq;
	using System.Net;
	using System.Net.Sockets;
	using Relativity.Transfer;
	using ServerStandIn;
	using Xunit;

	/// <summary>The web-service server's stand-in, started in-process for a test.</summary>
	internal static class StandInFixture
	{
		/// <summary>
		/// Starts the stand-in on a free localhost port over the data folder, writing the folder's instance.json
		/// first when one is given.
		/// </summary>
		public static StandInServer Start(string dataFolder, string instanceJson = null)
		{
			Directory.CreateDirectory(dataFolder);
			if (instanceJson != null)
			{
				File.WriteAllText(Path.Combine(dataFolder, "instance.json"), instanceJson);
			}

			var listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			var server = new StandInServer(port, dataFolder);
			server.Start();
			return server;
		}

		/// <summary>
		/// The one client of the kind that the plug-in service finds for user jsmith's connection to the stand-in's
		/// workspace.
		/// </summary>
		public static Lazy<ITransferClient, ITransferClientMetadata> FindClient(TransferClientPluginService plugins, StandInServer server, int workspaceId, ClientConfiguration configuration, WellKnownTransferClient client, string password = "Secret1234")
		{
			var connection = new RelativityConnectionInfo(server.BaseAddress, new BasicAuthenticationCredential("jsmith", password), workspaceId);
			return Assert.Single(plugins.Search(connection, configuration), x => x.Metadata.Client == client);
		}

		/// <summary>
		/// Stops the stand-in. The transfer cache keys the server's look-ups by host: they go too, so that a later
		/// test given the same port starts afresh.
		/// </summary>
		public static void Stop(StandInServer server)
		{
			string host = server.BaseAddress.ToString().ToUpperInvariant();
			TransferCache.Default.Where(x => x.Key.Contains("." + host)).Select(x => x.Key).ToList().ForEach(x => TransferCache.Default.Remove(x));
			server.Dispose();
		}

		/// <summary>
		/// An instance.json naming user jsmith (password Secret1234) and one workspace, with its default file
		/// location when one is given.
		/// </summary>
		public static string OneWorkspace(int workspaceId, string name, string defaultFileLocation = null)
		{
			string location = defaultFileLocation == null ? string.Empty : $", \"Default File Location\": \"{defaultFileLocation.Replace("\\", "\\\\")}\"";
			return $"{{ \"Users\": [ {{ \"UserName\": \"jsmith\", \"Password\": \"Secret1234\" }} ], \"Workspaces\": [ {{ \"Case Artifact ID\": {workspaceId}, \"Name\": \"{name}\"{location} }} ] }}";
		}
	}
}
