namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents the result of the read opeation. Includes the returned Relativity Object with values, Relativity Object Type information, and field information.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2011: Data Transfer Objects (DTOs) cannot be complex objects, only primitive types or collections of primitive or DTO types", Justification = "This warning does not apply to client side implementation")]
	public class ReadResult
	{
		/// <summary>
		/// Gets or sets an error message or successful followup describing the result.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "string", Justification = "Modifying the name would introduce a breaking change.")]
		public string Message { get; set; }

		/// <summary>
		/// Gets or sets the Object with values returned from the operation.
		/// </summary>
		public RelativityObject Object { get; set; }

		/// <summary>
		/// Gets or sets the Object Type of the Relativity Object returned in the read operation.
		/// </summary>
		public ObjectType ObjectType { get; set; }

		/// <summary>
		/// Gets or sets the token that can be used to detect conflicts during concurrent updates.
		/// </summary>
		public string ObjectVersionToken { get; set; }
	}
}
