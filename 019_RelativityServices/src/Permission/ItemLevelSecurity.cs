/*
 * Pairs an ArtifactID with an Enabled flag; LastModified starts at DateTime.MinValue until a
 * caller sets it.
 */
namespace Relativity.Services.Permission
{
	using System;
	using System.Diagnostics;

	[DebuggerDisplay("{" + nameof(ArtifactID) + "} " + nameof(Enabled) + ":{" + nameof(Enabled) + "}")]
	public class ItemLevelSecurity
	{
		public ItemLevelSecurity()
		{
			this.LastModified = DateTime.MinValue;
		}

		public int ArtifactID { get; set; }

		public bool Enabled { get; set; }

		public DateTime LastModified { get; set; }
	}
}
