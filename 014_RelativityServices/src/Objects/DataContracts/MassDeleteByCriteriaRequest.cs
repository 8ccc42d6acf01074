namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Describes a mass delete request that will delete all objects that meet certain criteria.
	/// </summary>
	[SuppressMessage(
		"Microsoft.Naming",
		"CA1720:IdentifiersShouldNotContainTypeNames",
		MessageId = "objectType",
		Justification = "This type represents mass delete requests, in which the object type is necessary information.")]
	public class MassDeleteByCriteriaRequest : IHasObjectIdentificationCriteria
	{
		/// <summary>
		/// Gets or sets the criteria that will be used to identify the objects to delete.
		/// </summary>
		public ObjectIdentificationCriteria ObjectIdentificationCriteria { get; set; }
	}
}
