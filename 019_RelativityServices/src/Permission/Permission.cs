/*
 * Permission adds no members to PermissionRef, so its identity and equality are those of
 * PermissionRef; it adds only the PDVMagic marker and the same debugger display.
 */
namespace Relativity.Services.Permission
{
	using System.Diagnostics;

	using Relativity.Kepler.Services;

	[PDVMagic]
	[DebuggerDisplay("{" + nameof(PermissionRef.Name) + "} " + "PermissionID" + ":{" + nameof(PermissionRef.PermissionID) + "} " + "ArtifactTypeID" + ":{" + nameof(PermissionRef.ArtifactType) + "." + nameof(PermissionRef.ArtifactType.ID) + "} " + "PermissionType" + ":{" + nameof(PermissionRef.PermissionType) + "." + nameof(PermissionRef.PermissionType.ID) + "}")]
	public class Permission : PermissionRef
	{
	}
}
