/*
 * Identifies a permission by PermissionID, artifact type, name and permission type, with
 * DataLocation attributes mapping these to 'ExtendedPermission', where PermissionID is marked as
 * the key field. Equality is looser than any one field: a matching PermissionID decides it
 * outright, and otherwise the artifact types must match and then either the names or a shared
 * single permission type.
 */
namespace Relativity.Services.Permission
{
	using System;
	using System.Diagnostics;

	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;

	[DebuggerDisplay("{" + nameof(Name) + "} " + "PermissionID" + ":{" + nameof(PermissionID) + "} " + "ArtifactTypeID" + ":{" + nameof(ArtifactType) + "." + nameof(ArtifactType.ID) + "} " + "PermissionType" + ":{" + nameof(PermissionType) + "." + nameof(PermissionType.ID) + "}")]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1501")]
	public class PermissionRef : IEquatable<PermissionRef>
	{
		/// <summary>
		/// Equals calls Equals on this instance's ArtifactType whenever the PermissionIDs differ,
		/// so ArtifactType must stay non-null; these defaults give a new instance that.
		/// </summary>
		public PermissionRef()
		{
			this.PermissionType = new PermissionType();
			this.ArtifactType = new ArtifactTypeIdentifier();
		}

		[DataLocation("ExtendedPermission", "Name", "Name", FieldType.FixedLengthText)]
		public string Name { get; set; }

		[DataLocation("ExtendedPermission", "ArtifactTypeID", "ArtifactType", FieldType.WholeNumber, -1, "ID")]
		[DataLocation("ArtifactGuid", "ArtifactGuid", "ArtifactTypeGuids", -1, "Guids", "ArtifactID", "ExtendedPermission", "ObjectTypeArtifactID")]
		public ArtifactTypeIdentifier ArtifactType { get; set; }

		[DataLocation("ExtendedPermission", "PermissionID", "PermissionID", FieldType.WholeNumber, KeyField = true, ArtifactTypeTableName = "ExtendedPermission")]
		public int PermissionID { get; set; }

		[DataLocation("ExtendedPermission", "Type", "PermissionType", FieldType.WholeNumber, -1, "ID")]
		[DataLocation("ExtendedPermission", "TypeName", "PermissionTypeName", FieldType.FixedLengthText, -1, "Name")]
		public PermissionType PermissionType { get; set; }

		/// <summary>
		/// Example: IDs 5 and 9 with equal artifact types, names 'A' and 'B' and both set to
		/// PermissionType.View are equal through the single-type rule; with PermissionType.Custom
		/// they are not.
		/// </summary>
		public bool Equals(PermissionRef other)
		{
			if (other == null)
			{
				return false;
			}

			if (ReferenceEquals(this, other))
			{
				return true;
			}

			var areEqual = false;
			if (this.PermissionID == other.PermissionID)
			{
				areEqual = true;
			}
			else if (this.ArtifactType.Equals(other.ArtifactType))
			{
				areEqual = InnerEquals(other);
			}

			return areEqual;
		}

		private bool InnerEquals(PermissionRef other)
		{
			var areEqual = false;
			// string.Equals here is ordinal and case-sensitive, and two null names count as equal.
			if (string.Equals(this.Name, other.Name))
			{
				areEqual = true;
			}
			else if (object.Equals(this.PermissionType, other.PermissionType) && this.PermissionType.IsSinglePermissionType())
			{
				areEqual = true;
			}
			return areEqual;
		}

		public override bool Equals(object obj)
		{
			if (obj == null)
			{
				return false;
			}

			if (ReferenceEquals(this, obj))
			{
				return true;
			}

			// The as-cast accepts subclasses, so a Permission and a PermissionValue with the same
			// PermissionID compare equal, and Selected plays no part.
			var other = obj as PermissionRef;
			return other != null && this.Equals(other);
		}

		public override int GetHashCode()
		{
			// Equals can match refs that differ in any single field (same PermissionID with any
			// other values, or different PermissionIDs with a shared name or single type), so no
			// field can feed the hash and every ref returns the same value.
			return 0;
		}
	}
}
