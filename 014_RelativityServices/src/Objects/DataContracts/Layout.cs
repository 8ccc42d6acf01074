namespace Relativity.Services.Objects.DataContracts
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents a layout that groups fields on the window.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class Layout : IHasArtifactID, IHasIdentifyingInformation, IHasGuids, IHasName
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
