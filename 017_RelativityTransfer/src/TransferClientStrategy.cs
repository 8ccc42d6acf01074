using System;
using System.Collections.Generic;
using System.Linq;

namespace Relativity.Transfer
{
	/// <summary>
	/// Description of which labels to discover relativity transfer clients.
	/// </summary>
    public class TransferClientStrategy : ITransferClientStrategy
	{
		/// <summary>
		/// Order is preference: index 0 is tried first.
		/// </summary>
		private static readonly List<WellKnownTransferClient> DefaultClientOrder = new List<WellKnownTransferClient>
		{
			WellKnownTransferClient.Aspera,
			WellKnownTransferClient.FileShare,
            WellKnownTransferClient.Http
        };

		private readonly List<WellKnownTransferClient> clients = new List<WellKnownTransferClient>();

		/// <summary>
		/// Specify a default preference candidate list.
		/// </summary>
		/// <example>
		/// This will create a candidate list based on this particular order. 1) aspera, 2) file share, 3) http
		/// </example>
		public TransferClientStrategy()
		{
			this.clients.AddRange(DefaultClientOrder);
		}

		/// <summary>
		/// Specify a preference candidate list.
		/// </summary>
		/// <param name="delimitedCandidates">
		/// A semicolon delimited list.
		/// </param>
		public TransferClientStrategy(string delimitedCandidates)
		{
			// An empty string throws too, reported as ArgumentNullException.
			if (string.IsNullOrEmpty(delimitedCandidates))
			{
				throw new ArgumentNullException(nameof(delimitedCandidates));
			}

			// Empty entries are dropped, so "Aspera;;FileShare;" gives two candidates; a string of
			// only semicolons gives an empty list.
			string[] splits = delimitedCandidates.Split(new string[] { ";" }, StringSplitOptions.RemoveEmptyEntries);
			// Enum.Parse is case-sensitive and throws ArgumentException for an unknown name;
			// whitespace around names is not trimmed.
			this.clients.AddRange(splits.Select(x => (WellKnownTransferClient)Enum.Parse(typeof(WellKnownTransferClient), x)));
		}

		/// <summary>
		/// Specify a preference candidate list.
		/// </summary>
		/// <param name="candidates">
		/// A list of transfer client candidates.
		/// </param>
		public TransferClientStrategy(IEnumerable<WellKnownTransferClient> candidates)
		{
			if (candidates == null)
			{
				throw new ArgumentNullException(nameof(candidates));
			}

			this.clients.AddRange(candidates);
		}
		/// <summary>
		/// Specify a preference candidate list.
		/// </summary>
		/// <param name="candidates">
		/// A list of transfer client candidates.
		/// </param>
		public TransferClientStrategy(IEnumerable<string> candidates)
		{
			if (candidates == null)
			{
				throw new ArgumentNullException(nameof(candidates));
			}

			// Each name must match an enum member exactly or Enum.Parse throws; a null element
			// throws ArgumentNullException.
			this.clients.AddRange(candidates.Select(x => (WellKnownTransferClient)Enum.Parse(typeof(WellKnownTransferClient), x)));
		}

		public IEnumerable<ITransferClientMetadata> GetSortedCandidates(RelativityConnectionInfo connectionInfo, IEnumerable<ITransferClientMetadata> availableClients)
		{
			List<ITransferClientMetadata> availableList = availableClients.ToList();
			// The result follows this strategy's order, not the discovery order. Preferences with
			// no available client are skipped, and the first matching client wins if several share
			// a kind. Example: preference Aspera, FileShare, Http with FileShare and
			// Http available gives FileShare, Http.
			return (from client in this.clients select availableList.FirstOrDefault(x => x.Client == client) into result where result != null select result).ToList();
		}
	}
}
