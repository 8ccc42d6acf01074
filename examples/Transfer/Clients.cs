namespace TransferExample
{
	using System;
	using Relativity.Transfer;

	/// <summary>The transfer clients the commands get from the transfer host (part 017).</summary>
	internal static class Clients
	{
		/// <summary>The transfer host for the connection the arguments give (url, user, password, workspace).</summary>
		public static RelativityTransferHost Host(string[] args, ITransferLog log)
		{
			return new RelativityTransferHost(new RelativityConnectionInfo(new Uri(args[1]), new BasicAuthenticationCredential(args[2], args[3]), int.Parse(args[4])), log);
		}

		/// <summary>
		/// The wanted client as the host chooses it (a <see cref="TransferClientStrategy"/> naming it: the installed
		/// client of the kind, when its support check passes), printed; null when there is none. The host holds the
		/// client and disposes of it.
		/// </summary>
		public static ITransferClient Find(RelativityTransferHost host, ClientConfiguration configuration, WellKnownTransferClient wanted)
		{
			return Print(host.CreateClientAsync(configuration, new TransferClientStrategy(new[] { wanted })).Result, wanted.ToString());
		}

		/// <summary>The client the host makes for the configuration's client identifier, printed; null when it is not installed.</summary>
		public static ITransferClient Create(RelativityTransferHost host, ClientConfiguration configuration)
		{
			return Print(host.CreateClient(configuration), configuration.ClientId.ToString());
		}

		/// <summary>Prints the client, or that none was had for what was wanted.</summary>
		public static ITransferClient Print(ITransferClient client, string wanted)
		{
			Console.WriteLine(client == null ? $"no client for {wanted} (none beside the program, or its support check fails)" : $"client: {client.Name} ({client.DisplayName})");
			return client;
		}

		/// <summary>The client's connection check, printing the check's messages and its outcome.</summary>
		public static bool ConnectionCheck(ITransferClient client)
		{
			var diagnostics = new DiagnosticsContext();
			diagnostics.DiagnosticMessage += (s, e) =>
			{
				if (!string.IsNullOrEmpty(e.Message))
				{
					Console.WriteLine($"check: {e.Message}");
				}
			};
			IConnectionCheckResult check = client.ConnectionCheckAsync(diagnostics).Result;
			Console.WriteLine($"connection check: {(check.IsSuccessful ? "passed" : "failed " + check.Message)}");
			return check.IsSuccessful;
		}
	}
}
