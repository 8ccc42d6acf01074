namespace Relativity.Services.Objects.DataContracts
{
	using System;

	/// <summary>
	/// Describes a reference to a Choice.
	/// </summary>
	public class ChoiceRef : IHasArtifactID, IHasIdentifyingInformation, IHasGuid
	{
		/// <summary>
		/// Gets or sets the guid of the object.
		/// </summary>
		public Guid? Guid { get; set; }

		/// <summary>
		/// Gets or sets the unique id of the object (Artifact ID).
		/// </summary>
		public int ArtifactID { get; set; }
	}
}
