namespace Backend.Tests
{
	using System;
	using System.IO;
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

		/// <summary>The transfer host for user jsmith's connection to the stand-in's workspace.</summary>
		public static RelativityTransferHost Host(StandInServer server, int workspaceId, string password = "Secret1234")
		{
			return new RelativityTransferHost(new RelativityConnectionInfo(server.BaseAddress, new BasicAuthenticationCredential("jsmith", password), workspaceId), new RelativityTransfer.ListLog());
		}

		/// <summary>
		/// The client of the kind that the host makes for the configuration, which names it; the host holds the client
		/// and disposes of it.
		/// </summary>
		public static ITransferClient FindClient(RelativityTransferHost host, ClientConfiguration configuration, WellKnownTransferClient client)
		{
			ITransferClient found = host.CreateClient(configuration);
			Assert.Equal(client, found?.Client);
			return found;
		}

		/// <summary>
		/// Stops the stand-in. The transfer cache keys the server's look-ups by host: the host's Clear drops them, so
		/// that a later test given the same port starts afresh.
		/// </summary>
		public static void Stop(StandInServer server)
		{
			using (RelativityTransferHost host = Host(server, Workspace.AdminWorkspaceId))
			{
				host.Clear();
			}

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
