/*
 * String constants for the tab service's names and routes; internal ones stay inside this
 * assembly, public ones reach callers.
 */
namespace Relativity.Services.Interfaces.Tab
{
	public class TabRouteConstants
	{
		internal const string SERVICE_MODULE_NAME = "Tab Module";
		internal const string SERVICE_NAME = "Tab Manager";
		internal const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/tabs";
		internal const string TAB_ID_STRING = "tabID";
		/// <summary>
		/// Concatenated at compile time from TAB_ID_STRING, giving "{tabID:int}".
		/// </summary>
		internal const string TAB_ID_ROUTE = "{" + TAB_ID_STRING + ":int}";

		public const string TAB_MODULE = "Relativity.Tabs";
		public const string TAB_ROUTE = "tabs";
	}
}
