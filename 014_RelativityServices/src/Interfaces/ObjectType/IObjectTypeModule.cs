using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.ObjectType
{
	/// <summary>
	/// The object type module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(ObjectTypeConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(ObjectTypeConstants.MODULE_PREFIX)]
	public interface IObjectTypeModule
	{
	}
}
