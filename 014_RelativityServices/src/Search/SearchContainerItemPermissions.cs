namespace Relativity.Services.Search
{
    /// <summary>
    /// Data model containing the CRUD and management permissions for search containers.
    /// </summary>
    public class SearchContainerItemPermissions
    {
        /// <summary>
        /// Gets or sets a flag indicating if the user has permission to add (create) new saved searches to a given container.
        /// </summary>   
        public bool AddSearch { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if the user has permission to update a given saved search.
        /// </summary>   
        public bool EditSearch { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if the user has permission to add (create) child search containers to a given container or "saved search folder".
        /// </summary>   
        public bool AddSearchFolder { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if the user has permission to update a given "saved search folder".
        /// </summary>   
        public bool EditSearchFolder { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if the user has permission to secure or change permissions on the saved search folder and any child items underneath it.
        /// </summary>   
        public bool SecureSearchFolder { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if the user has permission to delete a given "saved search folder".
        /// </summary>   
        public bool DeleteSearchFolder { get; set; }
    }
}
