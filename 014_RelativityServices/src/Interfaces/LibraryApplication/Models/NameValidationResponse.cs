namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;

	/// <summary>
	/// Represents a response object to a name validation request.
	/// </summary>
	public class NameValidationResponse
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
		/// Gets or sets a value indicating whether the proposed name is available.
		/// </summary>
		public bool IsAvailable { get; set; }

		/// <summary>
		/// Gets or sets messages to indicated the reason for name change rejection.
		/// </summary>
		public List<string> Messages { get; set; }
	}
}
