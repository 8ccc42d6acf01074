namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Representation of an unreflected or invalid value for a field type. This value is used as an indication that the value for the given field does
	/// not match the type of the field (because reflection failed) or it did not pass validation. This value is also used to indicate value of a
	/// reflected field that the user does not have permissions to access.
	/// </summary>
	[SuppressMessage(
		"Microsoft.Naming",
		"***CA1720:IdentifiersShouldNotContainTypeNames",
		MessageId = "Invalid",
		Justification = "This type is intended to represent an invalid value")]
	public class SecuredReflectedFieldValue
	{
		/// <summary>
		/// Gets or sets a value indicating whether indicates whether the value is an error or is valid but the user does not have permissions to view the value.
		/// </summary>
		public bool ItemSecured { get; set; } = true;
	}
}
