namespace Relativity.Services.Interfaces.InstanceSetting
{
	/// <summary>
	/// The object type name.
	/// </summary>
	public class InstanceSettingRouteConstants
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="InstanceSettingRouteConstants"/> class.
		/// </summary>
		public InstanceSettingRouteConstants()
		{
		}

		/// <summary>
		/// The module name used as a decoration attribute on your module implementation and to register the assembly in the object type table.
		/// </summary>
		internal const string SERVICE_MODULE_NAME = "Instance Settings Module";

		/// <summary>
		/// The service name used when registering the module SERVICE in the object type table.
		/// </summary>
		internal const string SERVICE_NAME = "Instance Settings Manager";

		/// <summary>
		/// The base route used for the services.
		/// </summary>
		internal const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/instancesettings";

		/// <summary>
		/// The tag string to be replaced in the NUnit tests.
		/// </summary>
		internal const string INSTANCE_SETTINGS_ID_STRING = "instanceSettingID";

		/// <summary>
		/// The tag string to be replaced in the NUnit tests.
		/// </summary>
		internal const string INSTANCE_SETTINGS_ID_ROUTE = "{instanceSettingID:int}";

		/// <summary>
		/// The module name used for registrations and references.
		/// </summary>
		public const string INSTANCE_SETTINGS_MODULE = "Relativity.InstanceSettings";

		/// <summary>
		/// The base route used for the services.
		/// </summary>
		public const string INSTANCE_SETTINGS_ROUTE = "instancesettings";
	}
}
