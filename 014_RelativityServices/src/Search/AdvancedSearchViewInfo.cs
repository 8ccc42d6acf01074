namespace Relativity.Services.Search
{
    using System.Collections.Generic;

    /// <summary>
    /// View information required by Advanced Search
    /// </summary>
    public class AdvancedSearchViewInfo
    {
        /// <summary>
        /// Gets or sets whether the current user has view permission for the current object type
        /// </summary> 
        public bool HasViewPermission { get; set; } 

        /// <summary>
        /// Gets or sets field information for the view's criteria
        /// </summary> 
        public List<string> FieldNames { get; set; }
    }
}
