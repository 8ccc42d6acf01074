namespace Relativity.Services.Permission
{
	using System;
	using System.Collections.Generic;

	/// <summary>
	/// The permissions one group holds on the admin area, a workspace or one item (ArtifactID).
	/// </summary>
	public class GroupPermissions
	{
		public GroupPermissions()
		{
			this.Permissions = new List<GenericPermission>();
		}

		public int GroupArtifactID { get; set; }

		public int ArtifactID { get; set; }

		public List<GenericPermission> Permissions { get; set; }

		public DateTime LastModified { get; set; }
	}
}
