namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System;
	using System.Collections.Generic;

	/// <summary>
	/// Represents a choice selected by the user to resolve a conflict at install time.
	/// </summary>
	public class ApplicationInstallConflictResolution
	{
		/// <summary>
		/// Gets or sets the conflict artifact identifier.
		/// </summary>
		[Obsolete("The new contract round-trips all information needed to resolve the conflict instead of relying on server-side state.")]
		public int ConflictCorrelationID { get; set; }

		/// <summary>
		/// Gets or sets the workspace identifier associated with the conflict, if any.
		/// </summary>
		public int WorkspaceID { get; set; }

		/// <summary>
		/// Gets or sets the artifact identifier associated with the conflicts, if any.
		/// </summary>
		public int ConflictArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the application component type.
		/// </summary>
		public ApplicationComponentType ApplicationComponentType { get; set; }

		/// <summary>
		///  Gets or sets the conflict type.
		/// </summary>
		public ApplicationInstallConflictResolutionType ResolutionType { get; set; }

		/// <summary>
		/// Gets or sets the identifier of the conflicting application, if any.
		/// </summary>
		public int? ConflictApplicationID { get; set; }

		/// <summary>
		/// Gets or sets the field identifiers associated with the conflict, if any.
		/// </summary>
		public List<Guid> FieldIdentifiers { get; set; }

		/// <summary>
		/// Gets or sets the value to use for renames or unique name resolution.
		/// </summary>
		public string Value { get; set; }
	}
}
