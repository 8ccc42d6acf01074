namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents an instance of any object in the system.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class RelativityObjectSlim : IHasArtifactID, IHasIdentifyingInformation
	{
		/// <summary>
		/// Gets or sets the artifact ID of the object.
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets contains a list of returned values (the order reflects the order of the requested fields).
		/// </summary>
		public List<object> Values { get; set; }
	}
}
