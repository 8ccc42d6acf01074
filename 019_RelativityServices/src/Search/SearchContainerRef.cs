/*
 * A minimal reference to a search container by ArtifactID and Name. Both properties are bound to
 * ExtendedSearchContainer columns with the same 26 passed by SearchContainer's entries.
 */
namespace Relativity.Services.Search
{
    using System.Diagnostics.CodeAnalysis;
    using Kepler.Exceptions;
    using Kepler.Services;
    using FieldType = Relativity.Services.Objects.DataContracts.FieldType;

    #region Location

    /// <exclude/>
    public class SearchContainerRef
    {
        /// <summary>
        /// Leaves ArtifactID at 0 and Name null. The saved-search constructors create it this way
        /// as an empty default.
        /// </summary>
        public SearchContainerRef()
        {
        }

        public SearchContainerRef(int artifactID)
        {
            ArtifactID = artifactID;
        }

        [DataLocation("ExtendedSearchContainer", "ArtifactID", "ArtifactID", FieldType.WholeNumber, 26, "", "", "", "ArtifactID")]
        public int ArtifactID { get; set; }

        [DataLocation("ExtendedSearchContainer", "Name", "Name", FieldType.FixedLengthText, 26, "", "", "", "Name")]
        public string Name { get; set; }
    }
    #endregion Location
}
