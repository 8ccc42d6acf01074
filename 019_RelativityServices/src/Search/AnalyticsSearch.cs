/*
 * Holds the settings of an analytics saved search: scope and folders, criteria, fields and sorts,
 * keyword and concept text, index, owner and audit data. The constructor fills the collection and
 * reference properties with empty instances, so callers can add to them without null checks. It
 * also stamps SearchType with SearchTypes.ANALYTICS, the value that SavedSearchRef.GetSearchType
 * maps back to this class.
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

    #region AnalyticsSearch

    /// <exclude/>
    [DebuggerDisplay("{ArtifactID} {Name}")]
    public class AnalyticsSearch : SavedSearchRef, ISavedSearch, IRelativityApplicationAssociable
    {
        /// <summary>
        /// Includes, Dashboard and the four audit properties are not created here and stay null or
        /// unset until assigned.
        /// </summary>
        public AnalyticsSearch()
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
            // This value is what makes GetSearchType return typeof(AnalyticsSearch). If it
            // changed, that round trip would break.
            SearchType = SearchTypes.ANALYTICS;
        }

        /// <summary>
        /// Runs the parameterless constructor first, so all the defaults are in place before
        /// ArtifactID is assigned.
        /// </summary>
        public AnalyticsSearch (int artifactId) : this ()
        {
            ArtifactID = artifactId;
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

        public string KeywordsText { get; set; }
        public string ConceptsText { get; set; }
        /// <summary>
        /// The minimum rank is held as a string rather than as a number.
        /// </summary>
        public string MinimumConceptRank { get; set; }
        public int FuzzinessLevel { get; set; }

        public string Keywords { get; set; }
        public string Notes { get; set; }
        public List<RelativityApplicationRef> RelativityApplications { get; set; }
        public UserRef SystemCreatedBy { get; set; }
        /// <summary>
        /// Nullable here, unlike the plain DateTime audit dates on AgentServer and SearchContainer.
        /// </summary>
        public Nullable<DateTime> SystemCreatedOn { get; set; }
        public UserRef SystemLastModifiedBy { get; set; }
        public Nullable<DateTime> SystemLastModifiedOn { get; set; }

        public Dashboard.DashboardRef Dashboard { get; set; }
    }
    #endregion AnalyticsSearch
}
