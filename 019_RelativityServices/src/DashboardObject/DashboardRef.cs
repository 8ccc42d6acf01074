/*
 * Identifies a dashboard by artifact ID, name or GUIDs.
 */
namespace Relativity.Services.DashboardObject
{
	using System;
	using System.Collections.Generic;

	public class DashboardRef
	{
		public DashboardRef()
		{
			Guids = new List<Guid>();
		}

		/// <summary>
		/// Chains to the parameterless constructor so Guids starts empty; the name overload chains
		/// here in turn.
		/// </summary>
		public DashboardRef(int artifactID) : this()
		{
			ArtifactID = artifactID;
		}

		public DashboardRef(int artifactID, string name) : this(artifactID)
		{
			Name = name;
		}

		/// <summary>
		/// Does not chain, so Guids is exactly the list given.
		/// </summary>
		public DashboardRef(List<Guid> guids)
		{
			Guids = guids;
		}

		public int ArtifactID { get; set; }

		public string Name { get; set; }

		public List<Guid> Guids { get; set; }
	}
}
