/*
 * Refers to a field by artifact ID, GUIDs or name, plus a view field ID; every constructor except
 * the GUID-list one starts Guids as a new empty list.
 */
namespace Relativity.Services.Field
{
	using System;
	using System.Collections.Generic;

	using Relativity.Kepler.Services;

	public class FieldRef
	{
		public FieldRef()
		{
			this.Guids = new List<Guid>();
		}

		public FieldRef(int artifactID)
		{
			this.ArtifactID = artifactID;
			this.Guids = new List<Guid>();
		}

		public FieldRef(List<Guid> guids)
		{
			this.Guids = guids;
		}

		public FieldRef(string name)
		{
			this.Name = name;
			this.Guids = new List<Guid>();
		}

		public int ArtifactID { get; set; }

		public int ViewFieldID { get; set; }

		public List<Guid> Guids { get; set; }

		public string Name { get; set; }
	}
}
