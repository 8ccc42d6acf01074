namespace Relativity.Services.Search
{
    /// <summary>
    /// Data model used for representing the tree structure of saved searches.
    /// </summary>
    public class SavedSearchContainerItem
    {
        /// <summary>
        /// Gets or sets a reference to the saved search that this data model represents.
        /// </summary>      
        public SavedSearchRef SavedSearch { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if the data model's permissions are inherited as part of a "secured object" scenario.
        /// </summary>           
        public bool Secured { get; set; }

        /// <summary>
        /// Gets or sets a data model containing the CRUD and management permissions for this saved search.
        /// </summary>           
        public SavedSearchContainerItemPermissions Permissions { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if this saved search is personal.
        /// </summary>           
        public bool Personal { get; set; }

        /// <summary>
        /// Gets or sets a data model containing the immediate parent of this search container.
        /// </summary>
        public SearchContainerRef ParentContainer { get; set; }
    }
}
