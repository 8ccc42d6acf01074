/*
 * Holds tab visibility settings, as GenericPermission trees, for one group in one workspace. The
 * constructor starts with an empty list and a LastModified of DateTime.MinValue, which stays until
 * a caller assigns a real time.
 */
namespace Relativity.Services.Permission
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics;

	[DebuggerDisplay("WorkspaceArtifactID:{" + nameof(WorkspaceArtifactID) + "} GroupArtifactID:{" + nameof(GroupArtifactID) + "}")]
	public class GroupTabVisibility
	{
		public GroupTabVisibility()
		{
			this.TabVisibility = new List<GenericPermission>();
			this.LastModified = DateTime.MinValue;
		}

		public int WorkspaceArtifactID { get; set; }

		public int GroupArtifactID { get; set; }

		public List<GenericPermission> TabVisibility { get; set; }

		public DateTime LastModified { get; set; }
	}
}
