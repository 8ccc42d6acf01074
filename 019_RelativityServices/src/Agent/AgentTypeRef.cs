/*
 * Identifies an agent type by artifact ID, name or GUIDs; the parameterless and ID constructors
 * start Guids as an empty list.
 */
namespace Relativity.Services.Agent
{
	using System;
	using System.Collections.Generic;

	public class AgentTypeRef
	{
		public AgentTypeRef()
		{
			this.Guids = new List<Guid>();
		}

		public AgentTypeRef(int artifactID)
		{
			this.Guids = new List<Guid>();
			this.ArtifactID = artifactID;
		}

		public AgentTypeRef(List<Guid> guids)
		{
			this.Guids = guids;
		}

		public string Name { get; set; }

		public int ArtifactID { get; set; }

		public List<Guid> Guids { get; set; }
	}
}
