/*
 * Holds string constants that name the matter service, its module and its routes. The
 * {workspaceID:int} segment of the base route matches only an integer.
 */
namespace Relativity.Services.Matter
{
	public class MatterConstants
	{
		public const string MODULE_PREFIX = "Relativity.Matters";
		public const string SERVICE_MODULE_NAME = "Matter Module";
		public const string SERVICE_NAME = "Matter Manager";
		public const string SERVICE_ROUTE = "matters";
		public const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/matters";
	}
}
