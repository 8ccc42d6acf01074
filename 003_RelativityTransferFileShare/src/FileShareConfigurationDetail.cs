/*
 * Exports the file share client's configuration docs for MEF discovery, reflected from the
 * attributes of a fresh FileShareClientConfiguration.
 */
using System.Collections.Generic;
using System.ComponentModel.Composition;

namespace Relativity.Transfer.FileShare
{
	[Export(typeof(IConfigurationDetail))]
	public class FileShareConfigurationDetail : IConfigurationDetail
	{
		/// <inheritdoc />
		public IEnumerable<ConfigurationDocItem> GetDocs()
		{
			return ClientConfiguration.GetReflectedDocItems(new FileShareClientConfiguration());
		}
	}
}
