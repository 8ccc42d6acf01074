using Relativity.Kepler.Services;

namespace Relativity.Services.SystemArtifact
{
	/// <summary>
	/// The system artifacts module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(SystemArtifactConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(SystemArtifactConstants.MODULE_PREFIX)]
	public interface ISystemArtifactsModule
	{
	}
}
