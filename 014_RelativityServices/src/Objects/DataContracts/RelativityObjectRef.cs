namespace Relativity.Services.Objects.DataContracts
{
	using System;

	/// <summary>
	/// Describes a reference to an actual object in the system.
	/// </summary>
	public class RelativityObjectRef : IHasArtifactID, IHasIdentifyingInformation, IHasGuid
	{
		/// <summary>
		/// Gets or sets the object's unique integer identifier (Artifact ID).
		/// Required if the Guid needed to uniquely identify the object is not set.
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the object's globally unique identifier (Guid).
		/// Required if the artifact ID needed to uniquely identify the object is not set.
		/// </summary>
		public Guid? Guid { get; set; }
	}
}
