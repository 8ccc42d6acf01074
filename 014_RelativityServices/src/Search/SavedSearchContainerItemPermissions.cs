namespace Relativity.Services.Search
{
    /// <summary>
    /// Data model containing the CRUD and management permissions for saved searches.
    /// </summary>
    public class SavedSearchContainerItemPermissions
    {
        /// <summary>
        /// Gets or sets a flag indicating if the user has permission to add (create) new saved searches to a given container or "saved search folder".
        /// </summary>   
        public bool AddSearch { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if the user has permission to update a given saved search.
        /// </summary>   
        public bool EditSearch { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if the user has permission to secure or change permissions on the saved search.
        /// </summary>   
        public bool SecureSearch { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if the user has permission to delete a given saved search.
        /// </summary>   
        public bool DeleteSearch { get; set; }
    }
}
