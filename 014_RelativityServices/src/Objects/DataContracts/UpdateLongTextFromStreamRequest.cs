namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Contains both a reference to the object to update by type with an artifactID and a reference to the field to update.
	/// </summary>
	public class UpdateLongTextFromStreamRequest
	{
		/// <summary>
		/// Gets or sets the object to update by type and artifactID.
		/// </summary>
		[SuppressMessage(
			"Microsoft.Naming",
			"CA1720:IdentifiersShouldNotContainTypeNames",
			MessageId = "object",
			Justification = "This type presents a request to update an object.")]
		public RelativityObjectRef Object { get; set; }

		/// <summary>
		/// Gets or sets the field to update.
		/// </summary>
		public FieldRef Field { get; set; }
	}
}
