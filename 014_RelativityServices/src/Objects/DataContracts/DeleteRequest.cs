namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents a request for an object to be deleted, including its object type. 
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class DeleteRequest
	{
		/// <summary>
		/// Gets or sets the object to delete.
		/// </summary>
		public RelativityObjectRef Object { get; set; }
	}
}
