namespace Relativity.Transfer.AzureFiles
{
	using System.Collections.Generic;
	using System.ComponentModel.Composition;

	/// <summary>
	/// Describes the configurable properties used within the Azure Files Transfer Client.
	/// </summary>
	[Export(typeof(IConfigurationDetail))]
	public class AzureFilesConfigurationDetail : IConfigurationDetail
	{
		/// <summary>
		/// Gets documentation about the client configuration settings.
		/// </summary>
		/// <returns>
		/// The enumeration of documentation elements that describe configurable properties used within the Azure Files Transfer Client.
		/// </returns>
		public IEnumerable<ConfigurationDocItem> GetDocs()
		{
			// A fresh instance reports the defaults that Initialize sets.
			return ClientConfiguration.GetReflectedDocItems(new AzureFilesClientConfiguration());
		}
	}
}
