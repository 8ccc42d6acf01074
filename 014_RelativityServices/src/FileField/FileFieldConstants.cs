namespace Relativity.Services.FileField
{
	/// <summary>
	/// Contains File Field Module Constants.
	/// </summary>
	public static class FileFieldConstants
	{
		/// <summary>
		/// The service module name.
		/// </summary>
		public const string SERVICE_MODULE_NAME = "File Field Module";

		/// <summary>
		/// The service name.
		/// </summary>
		public const string SERVICE_NAME = "File Field Manager";

		/// <summary>
		/// The module prefix.
		/// </summary>
		public const string MODULE_PREFIX = "Relativity.FileField";

		/// <summary>
		/// The full base route prefix.
		/// </summary>
		public const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/file";
	}
}
