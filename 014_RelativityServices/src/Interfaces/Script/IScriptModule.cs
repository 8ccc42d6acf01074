using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.Script
{
	/// <summary>
	/// The script module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(ScriptConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(ScriptConstants.MODULE_PREFIX)]
	public interface IScriptModule
	{
	}
}
