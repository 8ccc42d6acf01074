namespace Relativity.Services.Search
{
    /// <summary>
    /// Data model used for representing the tree structure of search containers.
    /// </summary>
    public class SearchContainerItem
    {
        /// <summary>
        /// Gets or sets a reference to the search container that this data model represents.
        /// </summary>      
        public SearchContainerRef SearchContainer { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if the data model's permissions are inherited as part of a "secured object" scenario.
        /// </summary>           
        public bool Secured { get; set; }

        /// <summary>
        /// Gets or sets a data model containing the CRUD and management permissions for this search container.
        /// </summary>           
        public SearchContainerItemPermissions Permissions { get; set; }

        /// <summary>
        /// Gets or sets a flag indicating if this search container has children.
        /// </summary> 
        public bool? HasChildren { get; set; }

        /// <summary>
        /// Gets or sets a data model containing the immediate parent of this search container.
        /// </summary>
        public SearchContainerRef ParentContainer { get; set; }
    }
}
