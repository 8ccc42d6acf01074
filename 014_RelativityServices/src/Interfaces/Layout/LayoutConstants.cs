namespace Relativity.Services.Interfaces.Layout
{
	/// <summary>
	/// Constant strings used for the layout module.
	/// </summary>
	public class LayoutConstants
	{
		/// <summary>
		/// The module name used for registrations and references.
		/// </summary>
		public const string MODULE_PREFIX = "Relativity.Layouts";

		/// <summary>
		/// The module name used as a decoration attribute on your module implementation and to register the assembly in the object type table.
		/// </summary>
		public const string SERVICE_MODULE_NAME = "Layout Module";

		/// <summary>
		/// The service name used when registering the module SERVICE in the object type table.
		/// </summary>
		public const string SERVICE_NAME = "Layout Manager";

		/// <summary>
		/// The base route used for the services.
		/// </summary>
		public const string SERVICE_ROUTE = "layouts";

		/// <summary>
		/// The business layer base route used for the services.
		/// </summary>
		public const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/layouts";

		/// <summary>
		/// The tag string to be replaced in the nunit tests.
		/// </summary>
		public const string LAYOUT_ID_STRING = "layoutID";
	}
}
