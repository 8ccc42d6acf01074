/*
 * Holds the settings of a data-grid saved search, with the same members as KeywordSearch. The
 * constructor creates the collections and references and stamps SearchType with
 * SearchTypes.DATAGRID, which GetSearchType maps back to this class. Unlike the other saved-search
 * classes, it leaves SearchIndex null, and only code in its own assembly can assign that property.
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

    #region DataGridSearch

    /// <exclude/>
    [DebuggerDisplay("{ArtifactID} {Name}")]
    public class DataGridSearch : SavedSearchRef, ISavedSearch, IRelativityApplicationAssociable
    {
        /// <summary>
        /// This is the only constructor, and it takes no artifact ID, so ArtifactID is set
        /// afterwards.
        /// </summary>
        public DataGridSearch()
            : base()
        {
            SearchFolders = new List<Folder.FolderRef>();
            Fields = new List<Field.FieldRef>();
            Sorts = new List<Sort>();
            SearchCriteria = new CriteriaCollection();
            SearchContainer = new SearchContainerRef();
            Owner = new UserRef();
            RelativityApplications = new List<RelativityApplicationRef>();
            // This stamp is what GetSearchType matches to return typeof(DataGridSearch).
            SearchType = SearchTypes.DATAGRID;
        }

        public int ArtifactTypeID { get; set; }
        public SearchContainerRef SearchContainer { get; set; }
        public UserRef Owner { get; set; }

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
        public Nullable<DateTime> SystemCreatedOn { get; set; }
        public UserRef SystemLastModifiedBy { get; set; }
        public Nullable<DateTime> SystemLastModifiedOn { get; set; }
        /// <summary>
        /// The constructor does not create this, and its setter is internal, so code outside this
        /// assembly cannot assign it.
        /// </summary>
        public SearchIndexRef SearchIndex { get; internal set; }

        public Dashboard.DashboardRef Dashboard { get; set; }
    }
    #endregion DataGridSearch
}
