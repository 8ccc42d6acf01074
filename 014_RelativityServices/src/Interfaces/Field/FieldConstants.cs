namespace Relativity.Services.Interfaces.Field
{
	/// <summary>
    /// Provides constants for the Field Object Manager Service
    /// </summary>
    public class FieldConstants
    {
	    /// <summary>
        /// The object manager module prefix.
        /// </summary>
        public const string MODULE_PREFIX = "Relativity.Fields";

	    /// <summary>
	    /// Contains Base URL info used in managers.
	    /// </summary>
	    public const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}";
    }
}
