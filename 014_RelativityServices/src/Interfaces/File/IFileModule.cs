using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.File
{
	/// <summary>
	/// The file module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(FileConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(FileConstants.MODULE_PREFIX)]
	public interface IFileModule
	{
	}
}
