using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.Layout
{
	/// <summary>
	/// The layout module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(LayoutConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(LayoutConstants.MODULE_PREFIX)]
	public interface ILayoutModule
	{
	}
}
