namespace Relativity.Services.Objects.DataContracts
{
	using System;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents a reference to a field.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class FieldRef : IHasArtifactID, IHasIdentifyingInformation, IHasName, IHasGuid, IHasViewFieldID
	{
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
		/// Gets or sets the guid of the object.
		/// </summary>
		public Guid? Guid { get; set; }

		/// <summary>
		/// Gets or sets the name of the field being referred to.
		/// </summary>
		public string Name { get; set; }
	}
}
