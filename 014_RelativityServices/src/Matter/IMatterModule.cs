using Relativity.Kepler.Services;

namespace Relativity.Services.Matter
{
	/// <summary>
	/// The matter module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(MatterConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(MatterConstants.MODULE_PREFIX)]
	public interface IMatterModule
	{
	}
}
