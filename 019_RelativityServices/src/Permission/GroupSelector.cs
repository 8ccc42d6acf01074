namespace Relativity.Services.Permission
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Group;

	/// <summary>
	/// Stores information about group selector (used when user want to grant permission to selected groups).
	/// </summary>
	public class GroupSelector
	{
		public GroupSelector()
		{
			this.DisabledGroups = new List<GroupRef>();
			this.EnabledGroups = new List<GroupRef>();
			// LastModified starts at DateTime.MinValue, so a fresh instance reads as older than
			// any real timestamp. Both group lists start empty.
			this.LastModified = DateTime.MinValue;
		}

		public List<GroupRef> DisabledGroups { get; set; }

		public List<GroupRef> EnabledGroups { get; set; }

		public DateTime LastModified { get; set; }
	}
}
