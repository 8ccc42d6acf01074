namespace Relativity.Services.Interfaces.ObjectType
{
	/// <summary>
	/// The constants used in the object type endpoints.
	/// </summary>
	public class ObjectTypeConstants
	{
		/// <summary>
		/// The prefix for processing the service registration for the object type endpoints.
		/// </summary>
		public const string MODULE_PREFIX = "Relativity.ObjectTypes";

		/// <summary>
		/// The name of the module for the service endpoints.
		/// </summary>
		public const string SERVICE_MODULE_NAME = "Object Type Module";

		/// <summary>
		/// The name of the services grouping for the object type endpoints.
		/// </summary>
		public const string SERVICE_NAME = "Object Type Manager";

		/// <summary>
		/// The route of the services for the object type endpoints.
		/// </summary>
		public const string SERVICE_ROUTE = "objecttypes";

		/// <summary>
		/// Constant used to retrieve the object type ID.
		/// </summary>
		public const string OBJECT_TYPE_ID = "objectTypeID";

		/// <summary>
		/// The base name of the services grouping for the object type endpoints.
		/// </summary>
		public const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/objecttypes";
	}
}
