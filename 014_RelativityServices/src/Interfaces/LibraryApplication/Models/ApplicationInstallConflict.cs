namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents a conflict that occurs at install time and how it may be resolved.
	/// </summary>
	public class ApplicationInstallConflict
	{
		/// <summary>
		/// Gets or sets the conflict artifact identifier.
		/// </summary>
		[Obsolete("The new contract round-trips all information needed to resolve the conflict instead of relying on server-side state.")]
		public int ConflictCorrelationID { get; set; }

		/// <summary>
		/// Gets or sets the conflict name.
		/// </summary>
		public DisplayableObjectIdentifier ConflictArtifactIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the conflict description.
		/// </summary>
		public string Description { get; set; }

		/// <summary>
		/// Gets or sets the conflict type.
		/// </summary>
		public ApplicationComponentType ApplicationComponentType { get; set; }

		/// <summary>
		///  Gets or sets the conflict type.
		/// </summary>
		public ApplicationInstallConflictType ConflictType { get; set; }

		/// <summary>
		/// Gets or sets the identifier of the conflicting application, if any.
		/// </summary>
		public DisplayableObjectIdentifier ConflictApplicationIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the resolutions available for the conflict.
		/// </summary>
		[Obsolete("This has been replaced with pre-filled resolution options of type ApplicationInstallConflictResolution. Use ResolutionOptions instead.")]
		public List<ApplicationInstallConflictResolutionType> Options { get; set; }

		/// <summary>
		/// Gets or sets the list of possible ways to resolve the conflict.
		/// </summary>
		public List<ApplicationInstallConflictResolution> ResolutionOptions { get; set; }
	}
}
