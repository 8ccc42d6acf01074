/*
 * Identifies a choice by artifact ID, name or GUIDs; only the GUID-list constructor keeps the
 * caller's list instead of a new empty one.
 */
namespace Relativity.Services.Choice
{
	using System;
	using System.Collections.Generic;

	public class ChoiceRef
	{
		public ChoiceRef()
		{
			this.Guids = new List<Guid>();
		}

		public ChoiceRef(int artifactID)
		{
			this.Guids = new List<Guid>();
			this.ArtifactID = artifactID;
		}

		public ChoiceRef(List<Guid> guids)
		{
			this.Guids = guids;
		}

		public int ArtifactID { get; set; }

		public string Name { get; set; }

		public List<Guid> Guids { get; set; }
	}
}
