namespace Relativity.Services.Search
{
    /// <summary>
    /// Access check result for a search; viewing the search, reaching its provider and viewing its
    /// criteria fields are reported as independent flags.
    /// </summary>
    public class SearchAccessStatus
    {
        /// <summary>
        /// Gets or sets whether the search exists
        /// </summary>
        public bool Exists { get; set; }

        /// <summary>
        /// Gets or sets whether the user has permission to view the search
        /// </summary> 
        public bool CanView { get; set; }

        /// <summary>
        /// Gets or sets whether the user can access the search's corresponding provider
        /// </summary> 
        public bool CanAccessSearchProvider { get; set; }

        /// <summary>
        /// Gets or sets whether the user has permission to view the criteria fields 
        /// </summary> 
        public bool CanViewCriteriaFields { get; set; }
    }
}
