namespace Relativity.Services.Objects.DataContracts
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Describes a choice object that can be associated with a field based on type.
	/// </summary>
	public class Choice : IHasArtifactID, IHasIdentifyingInformation, IHasName, IHasGuids
	{
		/// <summary>
		/// Gets or sets the name of the object.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the unique id of the object (Artifact ID).
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the guids of the object.
		/// </summary>
		[SuppressMessage("Relativity.CodeQuality", "RELA2010: Data Transfer Objects (DTOs) cannot have Inline or Explicit instantiations", Justification = "This warning does not apply to client side implementation")]
		public List<Guid> Guids { get; set; } = new List<Guid>();
	}
}
