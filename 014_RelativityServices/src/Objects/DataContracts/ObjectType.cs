namespace Relativity.Services.Objects.DataContracts
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents the type of an object.
	/// </summary>
	public class ObjectType : IObjectType, IHasArtifactID, IHasIdentifyingInformation, IHasName, IHasArtifactTypeID, IHasGuids
	{
		/// <summary>
		/// Gets or sets the artifact id of the object.
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the name of the object.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the guids of the object.
		/// </summary>
		[SuppressMessage("Relativity.CodeQuality", "RELA2010: Data Transfer Objects (DTOs) cannot have Inline or Explicit instantiations", Justification = "This warning does not apply to client side implementation")]
		public List<Guid> Guids { get; set; }

		/// <summary>
		/// Gets or sets the artifact ID of the object.
		/// </summary>
		public int ArtifactTypeID { get; set; }
	}
}
