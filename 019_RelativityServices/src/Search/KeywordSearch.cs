/*
 * Holds the settings of a keyword saved search: container, owner, index, scope and folders,
 * criteria, fields, sorts, search text and audit data. The constructor creates the collection and
 * reference properties as empty instances so callers can fill them without null checks. It stamps
 * SearchType with SearchTypes.KEYWORD, which SavedSearchRef.GetSearchType maps back to this class.
 * Includes, Dashboard and the audit fields start unset.
 */
namespace Relativity.Services.Search
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using Dashboard = Relativity.Services.DashboardObject;
    using Folder = Relativity.Services.Folder;
    using Field = Relativity.Services.Field;
    using Relativity.Services.User;
    using Relativity.Kepler.Services;
    using Relativity.Services.RelativityApplication;
    using Relativity.Services.SearchIndex;

    #region KeywordSearch

    /// <exclude/>
    [DebuggerDisplay("{ArtifactID} {Name}")]
    public class KeywordSearch : SavedSearchRef, ISavedSearch, IRelativityApplicationAssociable
    {
        /// <summary>
        /// This is the only constructor, and it takes no ID, so ArtifactID is assigned afterwards.
        /// </summary>
        public KeywordSearch()
            : base()
        {
            SearchFolders = new List<Folder.FolderRef>();
            Fields = new List<Field.FieldRef>();
            Sorts = new List<Sort>();
            SearchCriteria = new CriteriaCollection();
            SearchContainer = new SearchContainerRef();
            Owner = new UserRef();
            RelativityApplications = new List<RelativityApplicationRef>();
            SearchIndex = new SearchIndexRef();
            // Must stay SearchTypes.KEYWORD for GetSearchType to return typeof(KeywordSearch).
            SearchType = SearchTypes.KEYWORD;
        }
        public int ArtifactTypeID { get; set; }

        public SearchContainerRef SearchContainer { get; set; }
        public UserRef Owner { get; set; }
        public SearchIndexRef SearchIndex { get; set; }

        public Field.FieldRef Includes { get; set; }

        public ScopeType Scope { get; set; }
        public List<Folder.FolderRef> SearchFolders { get; set; }

        public bool RequiresManualRun { get; set; }

        public CriteriaCollection SearchCriteria { get; set; }

        public List<Field.FieldRef> Fields { get; set; }

        public List<Sort> Sorts { get; set; }

        public string QueryHint { get; set; }

        public bool SortByRank { get; set; }

        public string SearchText { get; set; }

        public string Keywords { get; set; }
        public string Notes { get; set; }
        public List<RelativityApplicationRef> RelativityApplications { get; set; }
        public UserRef SystemCreatedBy { get; set; }
        /// <summary>
        /// Nullable, so an unset creation date is null rather than DateTime.MinValue.
        /// </summary>
        public Nullable<DateTime> SystemCreatedOn { get; set; }
        public UserRef SystemLastModifiedBy { get; set; }
        public Nullable<DateTime> SystemLastModifiedOn { get; set; }

        public Dashboard.DashboardRef Dashboard { get; set; }
    }
    #endregion KeywordSearch
}
