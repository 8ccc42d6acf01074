namespace Relativity.Services.Search
{
    using System;
    using System.Diagnostics.CodeAnalysis;

    using Kepler.Exceptions;
    using Kepler.Services;
    using User = Relativity.Services.User;

    #region SavedSearch
    /// <exclude/>
    public class SavedSearchRef
    {
        /// <summary>
        /// Base reference for every saved search; SearchType names the concrete subclass.
        /// </summary>
        public SavedSearchRef()
        {
        }

        public SavedSearchRef(int artifactID)
        {
            ArtifactID = artifactID;
        }

        public int ArtifactID { get; set; }

        public string Name { get; set; }

        public string SearchType { get; set; }

        /// <summary>
        /// Converts the string representation of <see cref="SearchType"/> to this corresponding type.
        /// </summary>
        /// <returns>
        /// The corresponding type for a <see cref="SavedSearchRef"/> based on the contents of the <see cref="SearchType"/> property,
        /// or null if the <see cref="SearchType"/> is null, empty or not recognized.
        /// </returns>
        public Type GetSearchType()
        { 
            Type type = null;
            if(!String.IsNullOrEmpty(SearchType))
            { 
                // Matching is exact and case-sensitive, so "keywordsearch" returns null.
                switch (SearchType)
                {
                    case SearchTypes.ANALYTICS:
                        type = typeof(AnalyticsSearch);
                        break;
                    case SearchTypes.DTSEARCH:
                        type = typeof(dtSearch);
                        break;
                    case SearchTypes.KEYWORD:
                        type = typeof(KeywordSearch);
                        break;
                    case SearchTypes.DATAGRID:
                        type = typeof(DataGridSearch);
                        break;
                }
            }
            // Null means the caller cannot tell which subclass to build.
            return type;
        }
    }

    #endregion SavedSearch
}
