using Relativity.Transfer;
namespace Relativity.Transfer.Aspera
{
	using System.Collections.Generic;
	using System.ComponentModel.Composition;

	/// <summary>
	/// Provides Aspera-specific configuration documentation.
	/// </summary>
	[Export(typeof(IConfigurationDetail))]
	public class AsperaConfigurationDetail : IConfigurationDetail
	{
		/// <summary>
		/// Gets the documentation for each Aspera configuration setting.
		/// </summary>
		/// <returns>
		/// Returns the <see cref="ConfigurationDocItem"/> that define the provider configuration.
		/// </returns>
		public IEnumerable<ConfigurationDocItem> GetDocs()
		{
			// The docs come from reflecting on a fresh instance, so its ConfigurationDoc
			// attributes determine the output.
			return ClientConfiguration.GetReflectedDocItems(new AsperaClientConfiguration());
		}
	}
}
