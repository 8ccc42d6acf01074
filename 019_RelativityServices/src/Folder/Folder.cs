/*
 * Describes a folder with its parent, inheritance flag, audit data, permissions and child folders,
 * binding stored members to ExtendedFolder columns through DataLocation attributes. Children,
 * Selected and HasChildren carry no attribute and are set directly. The constructor creates
 * ParentFolder and Permissions, so a new folder starts with both non-null.
 */
namespace Relativity.Services.Folder
{
	using System;
	using System.Collections.Generic;

	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;
	using Relativity.Services.User;

	[PDVMagic]
	public class Folder : FolderRef
	{
		/// <summary>
		/// Only ParentArtifactID is mapped, into the ArtifactID member of ParentFolder; the
		/// parent's Name has no column here.
		/// </summary>
		[DataLocation("ExtendedFolder", "ParentArtifactID", "ParentArtifactID", FieldType.WholeNumber, 9, "ArtifactID",
			"",
			"",
			"ParentFolder")]

		public FolderRef ParentFolder { get; set; }

		[DataLocation("ExtendedFolder", "AccessControlListIsInherited", "AccessControlListIsInherited", FieldType.YesNo,
			9, "",
			"",
			"",
			"AccessControlListIsInherited")]

		public bool AccessControlListIsInherited { get; set; }

		/// <summary>
		/// Two columns fill this UserRef: CreatedBy into ArtifactID and SystemCreatedBy into Name.
		/// </summary>
		[DataLocation("ExtendedFolder", "CreatedBy", "SystemCreatedBy", FieldType.WholeNumber, 9, "ArtifactID", "", "",
			"SystemCreatedBy")]

		[DataLocation("ExtendedFolder", "SystemCreatedBy", "SystemCreatedByName", FieldType.FixedLengthText, 9, "Name",
			"",
			"",
			"SystemCreatedBy")]

		public UserRef SystemCreatedBy { get; set; }

		[DataLocation("ExtendedFolder", "SystemCreatedOn", "SystemCreatedOn", FieldType.Date, 9, "", "", "",
			"SystemCreatedOn")]

		public DateTime SystemCreatedOn { get; set; }

		/// <summary>
		/// LastModifiedBy fills ArtifactID and SystemLastModifiedBy fills Name of this UserRef.
		/// </summary>
		[DataLocation("ExtendedFolder", "LastModifiedBy", "LastModifiedBy", FieldType.WholeNumber, 9, "ArtifactID", "",
			"",
			"SystemLastModifiedBy")]

		[DataLocation("ExtendedFolder", "SystemLastModifiedBy", "SystemLastModifiedByName", FieldType.FixedLengthText, 9,
			"Name",
			"",
			"",
			"SystemLastModifiedBy")]

		public UserRef SystemLastModifiedBy { get; set; }

		[DataLocation("ExtendedFolder", "SystemLastModifiedOn", "SystemLastModifiedOn", FieldType.Date, 9, "", "", "",
			"SystemLastModifiedOn")]

		public DateTime SystemLastModifiedOn { get; set; }

		/// <summary>
		/// Mapped from the AccessControlListID column as a whole number.
		/// </summary>
		[DataLocation("ExtendedFolder", "AccessControlListID", "Permissions", FieldType.WholeNumber, 9, "", "", "",
			"Permissions")]
		public Permission Permissions { get; set; }

		public List<Folder> Children { get; set; }

		public bool Selected { get; set; }

		public bool HasChildren { get; set; }

		public Folder()
		{
			ParentFolder = new FolderRef();
			Permissions = new Permission();
		}
	}
}
