using System.Collections.Generic;
using System.ComponentModel.Composition;

namespace Relativity.Transfer.AzureBlob
{
	/// <summary>
	/// Provides a detailed view of the Azure Blob client configuration.
	/// </summary>
	[Export(typeof(IConfigurationDetail))]
	public class AzureBlobConfigurationDetail : IConfigurationDetail
	{
		/// <summary>
		/// Gets the configuration documentation.
		/// </summary>
		public IEnumerable<ConfigurationDocItem> GetDocs()
		{
			// A fresh instance is passed so the reflected docs show the defaults set by
			// Initialize.
			return ClientConfiguration.GetReflectedDocItems(new AzureBlobClientConfiguration());
		}
	}
}
