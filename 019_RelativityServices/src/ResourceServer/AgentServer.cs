/*
 * Describes an agent server as a ResourceServerRef extended with a status, a temporary directory
 * and audit fields, each read through DataLocation attributes. Where a property has two or three
 * attributes, they share the same last argument, which matches the property name, so several
 * stored columns feed one reference-typed property.
 */
namespace Relativity.Services.ResourceServer
{
	using System;
	using System.Diagnostics.CodeAnalysis;

	using Choice = Relativity.Services.Choice;
	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;
	using User = Relativity.Services.User;

	#region AgentServer
	/// <exclude/>
	public class AgentServer : ResourceServerRef
	{
        /// <summary>
        /// Three entries feed Status. The first is a whole-number column from ResourceServer tagged
        /// ArtifactID. The second is a text column from ExtendedResourceServer tagged Name. The
        /// third is an ArtifactGuid entry tagged Guids and joined on ArtifactID back to
        /// ResourceServer.
        /// </summary>
        [DataLocation("ResourceServer", "Status", "StatusID", FieldType.WholeNumber, 32, "ArtifactID", "", "", "Status")]
        [DataLocation("ExtendedResourceServer", "Status", "StatusName", FieldType.FixedLengthText, 32, "Name", "", "", "Status")]
        [DataLocation("ArtifactGuid", "ArtifactGuid", "StatusGuids", 32, "Guids", "ArtifactID", "ResourceServer", "Status", "", "", "Status")]
		public Choice.ChoiceRef Status { get; set; }

        /// <summary>
        /// The source column is URL, while the final argument, as everywhere here, matches the
        /// property name TempDirectory.
        /// </summary>
        [DataLocation("ExtendedResourceServer", "URL", "URL", FieldType.LongText, 32, "", "", "", "TempDirectory")]
        public string TempDirectory { get; set; }

        /// <summary>
        /// Read from two columns, CreatedBy and CreatedByName, which are tagged ArtifactID and Name
        /// and both end in SystemCreatedBy.
        /// </summary>
        [DataLocation("ExtendedResourceServer", "CreatedBy", "SystemCreatedBy", FieldType.WholeNumber, 32, "ArtifactID", "", "", "SystemCreatedBy")]
        [DataLocation("ExtendedResourceServer", "CreatedByName", "SystemCreatedByName", FieldType.FixedLengthText, 32, "Name", "", "", "SystemCreatedBy")]
        public User.UserRef SystemCreatedBy { get; set; }

        [DataLocation("ExtendedResourceServer", "LastModifiedBy", "SystemLastModifiedBy", FieldType.WholeNumber, 32, "ArtifactID", "", "", "SystemLastModifiedBy")]
        [DataLocation("ExtendedResourceServer", "LastModifiedByName", "SystemLastModifiedByName", FieldType.FixedLengthText, 32, "Name", "", "", "SystemLastModifiedBy")]
        public User.UserRef SystemLastModifiedBy { get; set; }

        /// <summary>
        /// This is a plain DateTime, so an unset value reads as DateTime.MinValue. The saved-search
        /// classes use Nullable&lt;DateTime&gt; for the same audit dates.
        /// </summary>
        [DataLocation("ExtendedResourceServer", "CreatedOn", "SystemCreatedOn", FieldType.Date, 32, "", "", "", "SystemCreatedOn")]
        public DateTime SystemCreatedOn { get; set; }

        [DataLocation("ExtendedResourceServer", "LastModifiedOn", "SystemLastModifiedOn", FieldType.Date, 32, "", "", "", "SystemLastModifiedOn")]
        public DateTime SystemLastModifiedOn { get; set; }
	}
	#endregion

}
