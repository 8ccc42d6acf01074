using Relativity.Kepler.Services;

namespace Relativity.Services.FileField
{
	/// <summary>
	/// The file field module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(FileFieldConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(FileFieldConstants.MODULE_PREFIX)]
	public interface IFileFieldModule
	{
	}
}
