namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Contains list of result of all delete jobs that was executed.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class DeleteReport
	{
		/// <summary>
		/// Gets or sets list of deleted objects.
		/// </summary>
		public List<DeleteItem> DeletedItems { get; set; }
	}
}
