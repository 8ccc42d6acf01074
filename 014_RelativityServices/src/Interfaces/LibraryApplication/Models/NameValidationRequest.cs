namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	/// <summary>
	/// Request object to validate a name.
	/// </summary>
	public class NameValidationRequest
	{
		/// <summary>
		/// Gets or sets the workspace identifier.
		/// </summary>
		public int WorkspaceID { get; set; }

		/// <summary>
		/// Gets or sets the conflict artifact identifier.
		/// </summary>
		public int ConflictArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the conflict type.
		/// </summary>
		public ApplicationInstallConflictType ConflictType { get; set; }

		/// <summary>
		/// Gets or sets the value to test.
		/// </summary>
		public string Value { get; set; }
	}
}
