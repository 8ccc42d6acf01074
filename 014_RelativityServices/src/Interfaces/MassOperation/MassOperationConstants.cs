namespace Relativity.Services.Interfaces.MassOperation
{
	/// <summary>
	/// Common constants for custom page mass operations.
	/// </summary>
	public class MassOperationConstants
    {
		/// <summary>
		/// The route of the services for the custom page mass operations endpoints.
		/// </summary>
		public const string CUSTOM_PAGE_SERVICE_ROUTE = "custompagemassoperations";

		/// <summary>
		/// The base-route of the services for the custom page mass operations endpoints.
		/// </summary>
		public const string CUSTOM_PAGE_BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/" + CUSTOM_PAGE_SERVICE_ROUTE;

		/// <summary>
		/// The route of the services for the event handler mass operations endpoints.
		/// </summary>
		public const string EVENT_HANDLER_SERVICE_ROUTE = "eventhandlermassoperations";

		/// <summary>
		/// The base-route of the services for the event handler mass operations endpoints.
		/// </summary>
		public const string EVENT_HANDLER_BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/" + EVENT_HANDLER_SERVICE_ROUTE;

		/// <summary>
		/// The name of the module for the service endpoints.
		/// </summary>
		public const string MASS_OPERATION_MODULE_NAME = "Mass Operation Module";
	}
}
