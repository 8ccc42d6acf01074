/*
 * Splits the known permission types into single ones (View, Edit, Delete, Secure, Add) and
 * multiple ones (Other, MassAction, Browser, AdminOperations, Custom), testing through
 * PermissionType.Equals; Unknown and unlisted IDs return false from both. PermissionRef uses the
 * single test in its equality.
 */
namespace Relativity.Services.Permission
{
	public static class PermissionTypeExtension
	{
		public static bool IsSinglePermissionType(this PermissionType permissionType)
		{
			var isSinglePermissionType = permissionType.Equals(PermissionType.View)
				|| permissionType.Equals(PermissionType.Edit)
				|| permissionType.Equals(PermissionType.Delete)
				|| permissionType.Equals(PermissionType.Secure)
				|| permissionType.Equals(PermissionType.Add);
			return isSinglePermissionType;
		}

		public static bool IsMultiplePermissionType(this PermissionType permissionType)
		{
			var isMultiplePermissionType = permissionType.Equals(PermissionType.Other)
				|| permissionType.Equals(PermissionType.MassAction)
				|| permissionType.Equals(PermissionType.Browser)
				|| permissionType.Equals(PermissionType.AdminOperations)
				|| permissionType.Equals(PermissionType.Custom);
			return isMultiplePermissionType;
		}
	}
}
