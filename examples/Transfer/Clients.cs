namespace TransferExample
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using Relativity.Transfer;

	/// <summary>The transfer clients the commands find through the plug-in service (part 017).</summary>
	internal static class Clients
	{
		/// <summary>
		/// Finds the installed clients through the plug-in service, prints them, and takes the wanted one with a
		/// <see cref="TransferClientStrategy"/> for the connection the arguments give (url, user, password, workspace);
		/// null when it is not beside the program. The plug-in service's container owns the client and disposes of it.
		/// </summary>
		public static ITransferClient Find(TransferClientPluginService plugins, string[] args, ClientConfiguration configuration, WellKnownTransferClient wanted)
		{
			var connection = new RelativityConnectionInfo(new Uri(args[1]), new BasicAuthenticationCredential(args[2], args[3]), int.Parse(args[4]));
			List<Lazy<ITransferClient, ITransferClientMetadata>> clients = plugins.Search(connection, configuration).ToList();
			Console.WriteLine("clients: " + string.Join(", ", clients.Select(x => $"{x.Metadata.Name} ({x.Metadata.DisplayName})")));
			ITransferClientMetadata chosen = new TransferClientStrategy(new[] { wanted }).GetSortedCandidates(connection, clients.Select(x => x.Metadata)).FirstOrDefault();
			return chosen == null ? null : clients.First(x => x.Metadata == chosen).Value;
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
