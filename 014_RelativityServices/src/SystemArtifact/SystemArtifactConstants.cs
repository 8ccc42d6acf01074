namespace Relativity.Services.SystemArtifact
{
	/// <summary>
	/// Base module constants
	/// </summary>
	public class SystemArtifactConstants
	{
		/// <summary>
		/// The system artifacts module
		/// </summary>
		public const string MODULE_PREFIX = "Relativity.SystemArtifacts";

		/// <summary>
		/// The name of the service module.
		/// </summary>
		public const string SERVICE_MODULE_NAME = "System Artifacts Module";

		/// <summary>
		/// Service route for RSAPI clients.
		/// </summary>
		public const string SERVICE_ROUTE = "systemartifacts";

		/// <summary>
		/// Service route for HTTP clients.
		/// </summary>
		public const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/" + SERVICE_ROUTE;
	}
}
