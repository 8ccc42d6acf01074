namespace Relativity.Services.Objects.DataContracts
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents the field of an object.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class Field : IHasArtifactID, IHasIdentifyingInformation, IHasGuids, IHasName, IHasViewFieldID
	{
		/// <summary>
		/// Gets or sets the category of the field's field.
		/// </summary>
		public FieldCategory FieldCategory { get; set; }

		/// <summary>
		/// Gets or sets the type of the field's field.
		/// </summary>
		public FieldType FieldType { get; set; }

		/// <summary>
		/// Gets or sets the artifact ID of the view field.
		/// </summary>
		[SuppressMessage("Microsoft.Workaround", "CA500:VariableNamesShouldNotMatchFieldNames", MessageId = "viewFieldID", Justification = "We need this to match the name for use with the API Object macro.")]
		public int ViewFieldID { get; set; }

		/// <summary>
		/// Gets or sets the unique id of the field being referred to (Artifact ID).
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the name of the field being referred to.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the guids of the object.
		/// </summary>
		[SuppressMessage("Relativity.CodeQuality", "RELA2010: Data Transfer Objects (DTOs) cannot have Inline or Explicit instantiations", Justification = "This warning does not apply to client side implementation")]
		public List<Guid> Guids { get; set; } = new List<Guid>();
	}
}
