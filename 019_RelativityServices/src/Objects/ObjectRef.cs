namespace Relativity.Services.Objects
{
	using System;
	using System.Collections.Generic;

	/// <summary>
	/// ArtifactGuids has no default and stays null until set.
	/// </summary>
	public class ObjectRef
	{
		public int ArtifactID { get; set; }

		public List<Guid> ArtifactGuids { get; set; }

		public int ArtifactTypeID { get; set; }

		public string Name { get; set; }

		/// <summary>
		/// Get or set whether item level security is enabled for this object
		/// </summary>
		public bool ItemSecured { get; set; }
	}
}
