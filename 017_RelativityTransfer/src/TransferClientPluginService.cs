/*
 * Discovers transfer clients and configuration details through MEF composition. Each search clears
 * its import list and calls CleanupResources. When no catalog was supplied, it falls back to an
 * AssemblyCatalog of the calling assembly. It then builds a fresh CompositionContainer and
 * composes this object so the ImportMany properties fill, and returns a copy of the list. Search
 * also exports the log, connection info and client configuration under contract names for plugins
 * to import. SearchMetadata runs Search with empty settings only to read client metadata.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.ComponentModel.Composition.Primitives;
using System.Linq;
using System.Reflection;

namespace Relativity.Transfer
{
	/// <summary>
	/// MEF plugin object implementation.
	/// </summary>
	internal class TransferClientPluginService : PluginServiceBase
	{
		public TransferClientPluginService(ITransferLog log)
			: base(log)
		{
			Clients = new List<Lazy<ITransferClient, ITransferClientMetadata>>();
			ConfigurationDetails = new List<IConfigurationDetail>();
		}

		public TransferClientPluginService(ComposablePartCatalog catalog, ITransferLog log)
			: base(catalog, log)
		{
			Clients = new List<Lazy<ITransferClient, ITransferClientMetadata>>();
			ConfigurationDetails = new List<IConfigurationDetail>();
		}

		/// <summary>
		/// Lazy imports let metadata be read without constructing a client; cleared at the start of
		/// each Search.
		/// </summary>
		[System.ComponentModel.Composition.ImportMany(typeof(ITransferClient))]
		private IList<Lazy<ITransferClient, ITransferClientMetadata>> Clients { get; set; }

		[System.ComponentModel.Composition.ImportMany(typeof(IConfigurationDetail))]
		private IList<IConfigurationDetail> ConfigurationDetails { get; set; }

		public IEnumerable<Lazy<ITransferClient, ITransferClientMetadata>> Search(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration)
		{
			this.Clients.Clear();

			this.CleanupResources();

			//if incoming catalog is null, default to the assembly catalog
			if (this.ComposablePartCatalog == null)
			{
				// Once set here, the catalog is kept for later searches, so the first caller's
				// assembly decides what every later search finds.
				Assembly asm = Assembly.GetCallingAssembly();
				this.ComposablePartCatalog = new AssemblyCatalog(asm);
			}

			this.CompositionContainer = new CompositionContainer(this.ComposablePartCatalog);

			//add log
			AttributedModelServices.ComposeExportedValue<ITransferLog>(this.CompositionContainer, "Logger", this.Log);
			//add connection settings
			AttributedModelServices.ComposeExportedValue<RelativityConnectionInfo>(this.CompositionContainer, "RelativityConnectionInfo", connectionInfo);
			//add client configuration settings
			AttributedModelServices.ComposeExportedValue<ClientConfiguration>(this.CompositionContainer, "ClientConfiguration", configuration);

			AttributedModelServices.ComposeParts(this.CompositionContainer, this);

			// Returns a copy so the next Search, which clears Clients, does not empty lists
			// already handed out.
			return new List<Lazy<ITransferClient, ITransferClientMetadata>>(this.Clients);
		}

		public IEnumerable<IConfigurationDetail> SearchConfigurationDetails()
		{
			this.ConfigurationDetails.Clear();

			this.CleanupResources();

			//if incoming catalog is null, default to the assembly catalog
			if (this.ComposablePartCatalog == null)
			{
				Assembly asm = Assembly.GetCallingAssembly();
				this.ComposablePartCatalog = new AssemblyCatalog(asm);
			}

			this.CompositionContainer = new CompositionContainer(this.ComposablePartCatalog);
			
			AttributedModelServices.ComposeParts(this.CompositionContainer, this);

			return new List<IConfigurationDetail>(this.ConfigurationDetails);
		}

		public IEnumerable<ITransferClientMetadata> SearchMetadata()
		{
			return Search(new RelativityConnectionInfo(), new ClientConfiguration()).Select(x => x.Metadata).ToList();
		}
	}
}
