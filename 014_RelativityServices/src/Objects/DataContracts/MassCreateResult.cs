namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Results of a mass create request.
	/// </summary>
	public class MassCreateResult
	{
		/// <summary>
		/// Gets or sets the references to all the objects successfully created from a mass create request.
		/// </summary>
		[SuppressMessage(
			"Microsoft.Usage",
			"CA2227:CollectionPropertiesShouldBeReadOnly",
			Justification = "This class is a DTO; collection properties should be able to be set")]
		public IReadOnlyList<RelativityObjectRef> Objects { get; set; }

		/// <summary>
		/// Gets or sets whether the mass create process was successful.
		/// </summary>
		public bool Success { get; set; }

		/// <summary>
		/// Gets or sets a message describing any problems that occurred during the mass create process, or
		/// if no problems occurred, a success message.
		/// </summary>
		public string Message { get; set; }
	}
}
