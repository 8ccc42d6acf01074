namespace Relativity.Services.DataContracts.DTOs.ItemListView
{
	/// <summary>
	/// This contains the result of relativityworkflow HTTP Get call to get the Url of the workspace tab list page.
	/// </summary>
	public class WorkspaceTabListPageUrl
    {
		/// <summary>
		/// Set to true if the list page is eligible for redirection; otherwise set to false.
		/// </summary>
        public bool CanRedirectToListPage { get; set; }

		/// <summary>
		/// Stores the actual Url of the tab list page; if the page cannot be redirected, blank string, 
		/// otherwise actual string url.
		/// </summary>
        public string Url { get; set; }
    }
}
