namespace Relativity.Services.Interfaces.SearchProvider
{
    /// <summary>
    /// Route and file names for the search provider service.
    /// </summary>
    public class SearchProviderConstants
    {
        /// <summary>
        /// The internal constants feed the service's own attributes; the workspace ID in
        /// BASE_SERVICE_ROUTE must parse as an int.
        /// </summary>
        internal const string SERVICE_MODULE_NAME = "SearchProvider Module";

        internal const string SERVICE_NAME = "SearchProvider Manager";

        internal const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/searchproviders";

        internal const string SEARCH_PROVIDER_ID_STRING = "searchProviderArtifactID";

        /// <summary>
        /// Service module string to be used in kepler objects. 
        /// </summary>
        public const string MODULE_PREFIX = "Relativity.SearchProviders";

        /// <summary>
        /// Route for searchproviders service.
        /// </summary>
        public const string SERVICE_ROUTE = "searchproviders";

        /// <summary>
        /// DLL file for DT Search Provider
        /// </summary>
        public const string DT_SEARCH_DLL = "kCura.EDDS.DTSearchSearchProvider.dll";

        /// <summary>
        /// DLL File for Keyword Search Provider 
        /// </summary>
        public const string KEYWORD_SEARCH_DLL = "kCura.EDDS.SQLServer2005SearchProvider.dll";

        /// <summary>
        /// DLL File for Content Analyst Search Provider
        /// </summary>
        public const string CONTENT_ANALYST_DLL = "kCura.EDDS.ContentAnalystSearchProvider.dll";
    }
}
