/*
 * Extends SearchContainerRef with a parent reference and audit fields, each read through
 * DataLocation attributes on ExtendedSearchContainer. Each reference-typed property takes two
 * entries that share the property name as their last argument: one is tagged ArtifactID and one is
 * tagged Name. That matches the two members of SearchContainerRef and UserRef. The class also
 * carries a PDVMagic attribute.
 */
namespace Relativity.Services.Search
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Kepler.Services;
    using FieldType = Relativity.Services.Objects.DataContracts.FieldType;
    using User = Relativity.Services.User;

    #region Location

    /// <exclude/>
    [PDVMagic]
    public class SearchContainer : SearchContainerRef
    {
        public SearchContainer()
            : base()
        {
            // Created up front, so ParentSearchContainer is not null right after construction and
            // its ArtifactID can be set directly.
            ParentSearchContainer = new SearchContainerRef();
        }

        /// <summary>
        /// ParentArtifactID and ParentName fill the ArtifactID and Name of the parent reference.
        /// </summary>
        [DataLocation("ExtendedSearchContainer", "ParentArtifactID", "ParentSearchContainer", FieldType.WholeNumber, 26, "ArtifactID", "", "", "ParentSearchContainer")]
        [DataLocation("ExtendedSearchContainer", "ParentName", "ParentSearchContainerName", FieldType.FixedLengthText, 26, "Name", "", "", "ParentSearchContainer")]
        public SearchContainerRef ParentSearchContainer { get; set; }

        [DataLocation("ExtendedSearchContainer", "CreatedBy", "SystemCreatedBy", FieldType.WholeNumber, 26, "ArtifactID", "", "", "SystemCreatedBy")]
        [DataLocation("ExtendedSearchContainer", "CreatedByName", "SystemCreatedByName", FieldType.FixedLengthText, 26, "Name", "", "", "SystemCreatedBy")]
        public User.UserRef SystemCreatedBy { get; set; }

        /// <summary>
        /// A plain DateTime, so an unset value reads as DateTime.MinValue.
        /// </summary>
        [DataLocation("ExtendedSearchContainer", "CreatedOn", "SystemCreatedOn", FieldType.Date, 26, "", "", "", "SystemCreatedOn")]
        public DateTime SystemCreatedOn { get; set; }

        [DataLocation("ExtendedSearchContainer", "LastModifiedBy", "SystemLastModifiedBy", FieldType.WholeNumber, 26, "ArtifactID", "", "", "SystemLastModifiedBy")]
        [DataLocation("ExtendedSearchContainer", "LastModifiedByName", "SystemLastModifiedByName", FieldType.FixedLengthText, 26, "Name", "", "", "SystemLastModifiedBy")]
        public User.UserRef SystemLastModifiedBy { get; set; }

        [DataLocation("ExtendedSearchContainer", "LastModifiedOn", "SystemLastModifiedOn", FieldType.Date, 26, "", "", "", "SystemLastModifiedOn")]
        public DateTime SystemLastModifiedOn { get; set; }
    }
    #endregion Location
}
