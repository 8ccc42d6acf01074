namespace Relativity.Services.Objects.DataContracts
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Describes a particular value assigned to an Object.
	/// </summary>
	public class RelativityObjectValue : IHasArtifactID, IHasIdentifyingInformation, IHasGuids, IHasName
	{
		/// <summary>
		/// Gets or sets the unique id of the object.
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the name of the object.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the artifact is allowed to be seen.
		/// </summary>
		public bool ItemSecured { get; set; }

		/// <summary>
		/// Gets or sets the guids of the object.
		/// </summary>
		[SuppressMessage("Relativity.CodeQuality", "RELA2010: Data Transfer Objects (DTOs) cannot have Inline or Explicit instantiations", Justification = "This warning does not apply to client side implementation")]
		public List<Guid> Guids { get; set; } = new List<Guid>();
	}
}
