namespace Backend.Tests.RelativityTransferClient
{
	using System;
	using System.Linq;
	using Backend.Tests.RelativityTransfer;
	using Relativity.Transfer;
	using Relativity.Transfer.FileShare;
	using Xunit;

	/// <summary>
	/// Job X3: the plug-in service, given the plug-in folder's catalog (as the transfer host gives it), finds the built
	/// clients in the program's folder and a strategy chooses one.
	/// </summary>
	[Collection(PluginSearchCollection.Name)]
	public class TransferClientPluginServiceTests
	{
		[Fact]
		public void FindsTheFileShareClientWithItsAttributesMetadataAndTheStrategyChoosesIt()
		{
			var connection = new RelativityConnectionInfo(new Uri("http://localhost:1/"), new BasicAuthenticationCredential("u", "p"), 1000001);
			using (var catalog = new DirectoryCatalog2(new ListLog()))
			using (var plugins = new TransferClientPluginService(catalog, new ListLog()))
			{
				Lazy<ITransferClient, ITransferClientMetadata>[] found = plugins.Search(connection, new FileShareClientConfiguration()).ToArray();
				ITransferClientMetadata chosen = new TransferClientStrategy("FileShare;Http").GetSortedCandidates(connection, found.Select(x => x.Metadata)).First();

				Assert.Equal("File-Share", chosen.Name);
				Assert.Equal("Direct", chosen.DisplayName);
				Assert.Equal("0315D6C7-FF07-41E2-9C25-16573FC6B9DE", chosen.Id);
				Assert.Equal(TransferClientAttributes.FileSystem | TransferClientAttributes.HighSpeed, chosen.Attributes);
				Assert.StartsWith("File-Share mode is significantly faster", chosen.Description);
				ITransferClient client = found.Single(x => x.Metadata == chosen).Value;
				Assert.Equal(WellKnownTransferClient.FileShare, client.Client);
				Assert.Equal(connection, client.ConnectionInfo);
			}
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
