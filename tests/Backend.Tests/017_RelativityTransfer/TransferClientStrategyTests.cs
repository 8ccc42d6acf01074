/*
 * Checks how a TransferClientStrategy orders transfer clients. GetSortedCandidates walks the
 * clients the strategy names, in its order, and keeps only those found in the available metadata,
 * so clients that are unavailable or unnamed drop out.
 */
namespace Backend.Tests.RelativityTransferClient
{
	using System;
	using System.Linq;
	using Relativity.Transfer;
	using Xunit;

	public class TransferClientStrategyTests
	{
		private static readonly ITransferClientMetadata[] Available =
		{
			new TransferClientMetadataAttribute { Client = WellKnownTransferClient.Http, Name = "Http" },
			new TransferClientMetadataAttribute { Client = WellKnownTransferClient.AzureBlob, Name = "AzureBlob" },
			new TransferClientMetadataAttribute { Client = WellKnownTransferClient.FileShare, Name = "File-Share" },
		};

		[Fact]
		public void CandidatesFollowTheStrategysOrderAndSkipClientsNotAvailable()
		{
			var connection = new RelativityConnectionInfo();

			// Default: Aspera (not available), then FileShare, then Http; AzureBlob is not named.
			Assert.Equal(
				new[] { WellKnownTransferClient.FileShare, WellKnownTransferClient.Http },
				TransferClientStrategies.DefaultStrategy.GetSortedCandidates(connection, Available).Select(x => x.Client).ToArray());
			// Empty entries between semicolons are ignored, and both named clients are available,
			// so they come back in the string's order: AzureBlob, then Http.
			Assert.Equal(
				new[] { WellKnownTransferClient.AzureBlob, WellKnownTransferClient.Http },
				new TransferClientStrategy("AzureBlob;;Http;").GetSortedCandidates(connection, Available).Select(x => x.Client).ToArray());
			// An unrecognised client name fails when the strategy is constructed, not later when
			// candidates are sorted.
			Assert.Throws<ArgumentException>(() => new TransferClientStrategy("Ftp"));
		}
	}
}
