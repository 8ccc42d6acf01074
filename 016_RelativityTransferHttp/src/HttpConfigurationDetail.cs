/*
 * Exports the HTTP configuration docs by reflecting over a freshly built default
 * HttpClientConfiguration, so reported defaults come from its parameterless constructor.
 */
using System.Collections.Generic;
using System.ComponentModel.Composition;

namespace Relativity.Transfer.Http
{
	[Export(typeof(IConfigurationDetail))]
	public class HttpConfigurationDetail : IConfigurationDetail
	{
		public IEnumerable<ConfigurationDocItem> GetDocs()
		{
			return ClientConfiguration.GetReflectedDocItems(new HttpClientConfiguration());
		}
	}
}
