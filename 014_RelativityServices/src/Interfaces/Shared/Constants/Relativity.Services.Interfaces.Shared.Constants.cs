namespace Relativity.Services.Interfaces.Shared.Constants
{
	/// <summary>
	/// Represents the set of constants used to define the various API endpoints.
	/// </summary>
	public static class RouteConstants
	{
		/// <summary>
		/// The workspace route route.
		/// </summary>
		public const string WORKSPACE_ROUTE = "workspace";

		/// <summary>
		/// The ROUTE constants hold route templates while the STRING constants hold the bare
		/// parameter names.
		/// </summary>
		internal const string INCLUDE_METADATA_ROUTE = "{includeMetadata:bool}";

		internal const string INCLUDE_METADATA_STRING = "includeMetadata";

		internal const string INCLUDE_ACTIONS_ROUTE = "{includeActions:bool}";

		internal const string INCLUDE_ACTIONS_STRING = "includeActions";

		/// <summary>
		/// Yields "{includeMetadata:bool}/{includeActions:bool}", the same segment pair the Read
		/// routes spell out literally.
		/// </summary>
		internal const string INCLUDE_METADATA_AND_ACTIONS_ROUTE = INCLUDE_METADATA_ROUTE + "/" + INCLUDE_ACTIONS_ROUTE;

		internal const string WORKSPACE_ID_STRING = "workspaceID";

	}
}
