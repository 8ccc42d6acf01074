/*
 * Adds a Selected flag to PermissionRef. Equality and hashing are inherited and ignore Selected,
 * so two values with the same PermissionID are equal even when only one is selected.
 */
namespace Relativity.Services.Permission
{
	using System.Diagnostics;

	[DebuggerDisplay("{" + nameof(PermissionRef.Name) + "} " + "PermissionID" + ":{" + nameof(PermissionRef.PermissionID) + "} " + "ArtifactTypeID" + ":{" + nameof(PermissionRef.ArtifactType) + "." + nameof(PermissionRef.ArtifactType.ID) + "} " + "PermissionType" + ":{" + nameof(PermissionRef.PermissionType) + "." + nameof(PermissionRef.PermissionType.ID) + "} " + nameof(Selected) + ":{" + nameof(Selected) + "}")]
	public class PermissionValue : PermissionRef
	{
		public bool Selected { get; set; }
	}
}
