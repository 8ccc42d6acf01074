using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.InstanceSetting
{
	/// <summary>
	/// The instance settings module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(InstanceSettingRouteConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(InstanceSettingRouteConstants.INSTANCE_SETTINGS_MODULE)]
	public interface IInstanceSettingsModule
	{
	}
}
