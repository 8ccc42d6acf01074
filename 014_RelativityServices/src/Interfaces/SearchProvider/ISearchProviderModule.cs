using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.SearchProvider
{
	/// <summary>
	/// The search provider module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(SearchProviderConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(SearchProviderConstants.MODULE_PREFIX)]
	public interface ISearchProviderModule
	{
	}
}
