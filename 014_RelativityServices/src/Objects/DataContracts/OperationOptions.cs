namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents options that may be applied to operations. This is the base class for individual operation options.
	/// </summary>
	[SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "object", Justification = "This type represents \"options\" in general and needs to specify the kind of options it is")]
	public class OperationOptions
	{
		/// <summary>
		/// Gets or sets the model of the calling context of the request.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "object", Justification = "This type represents querying for an object.")]
		public CallingContext CallingContext { get; set; }
	}
}
