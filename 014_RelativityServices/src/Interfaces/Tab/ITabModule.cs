using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.Tab
{
	/// <summary>
	/// The tab module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(TabRouteConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(TabRouteConstants.TAB_MODULE)]
	public interface ITabModule
	{
	}
}
