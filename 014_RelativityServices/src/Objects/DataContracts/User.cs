namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Represents information about an user (includes name and email) and the artifact ID that identifies the user uniquely.
	/// </summary>
	public class User : IHasArtifactID, IHasIdentifyingInformation, IHasName
	{
		/// <summary>
		/// Gets or sets. unique id of the object (Artifact ID).
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the email Address of the user.
		/// </summary>
		public string EmailAddress { get; set; }

		/// <summary>
		/// Gets or sets the name of the object.
		/// </summary>
		public string Name { get; set; }
	}
}
