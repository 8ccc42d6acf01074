/*
 * Holds the naming and route strings for a file service, with a workspace-scoped base route and
 * action segments meant to sit under it.
 */
namespace Relativity.Services.Interfaces.File
{
	public static class FileConstants
	{
		private const string _WORKSPACE_ID_ROUTE_PARAM = "/{workspaceID:int}/";
		internal const string SERVICE_MODULE_NAME = "File Module";
		internal const string SERVICE_NAME = "File Manager";
		internal const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/files";
		internal const string GET_NATIVES_FOR_SEARCH_ROUTE = "getnativesforsearch";
		internal const string GET_NATIVES_FOR_PRODUCTION_ROUTE = "getnativesforproduction";
		internal const string GET_IMAGES_FOR_PRODUCTION_DOCUMENTS_ROUTE = "getimagesforproductiondocuments";
		internal const string GET_IMAGES_FOR_DOCUMENTS_ROUTE = "getimagesfordocuments";
		/// <summary>
		/// The only action route with its own placeholder, an int documentID, so each call names
		/// one document.
		/// </summary>
		internal const string GET_PRODUCED_IMAGES_FOR_DOCUMENT_ROUTE = "getproducedimagesfordocument/{documentID:int}";
		internal const string GET_IMAGES_FOR_EXPORT_ROUTE = "getimagesforexport";
		/// <summary>
		/// Public, unlike the internal constants, so code outside this assembly can read it.
		/// </summary>
		public const string MODULE_PREFIX = "Relativity.Files";
		public const string SERVICE_ROUTE = "files";
	}
}
