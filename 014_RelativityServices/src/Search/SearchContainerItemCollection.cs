namespace Relativity.Services.Search
{
    using System.Collections.Generic;

    /// <summary>
    /// Flat lists of folders and saved searches; the tree shape is rebuilt from each item's
    /// ParentContainer.
    /// </summary>
    public class SearchContainerItemCollection
    {
        public SearchContainerItemCollection()
        {
            // Both lists start empty, so a new instance can be enumerated or added to without null
            // checks.
            this.SearchContainerItems = new List<SearchContainerItem>();
            this.SavedSearchContainerItems = new List<SavedSearchContainerItem>();
        }

        /// <summary>
        /// Gets or sets search containers in a flat collection
        /// </summary> 
        public List<SearchContainerItem> SearchContainerItems { get; set; }

        /// <summary>
        /// Gets or sets saved searches in a flat collection
        /// </summary> 
        public List<SavedSearchContainerItem> SavedSearchContainerItems { get; set; }
    }
}
