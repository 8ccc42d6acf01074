namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents DTO with information about deletion process.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	[SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Justification = "We don't want to allow for an exception to be constructed without a report")]
	public class DeleteResult
	{
		/// <summary>
		/// Gets or sets information of the different stages are executed in process of deletion of object from database.
		/// </summary>
		public DeleteReport Report { get; set; }
	}
}
