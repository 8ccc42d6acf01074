namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Describes a mass update request that will update already-updated objects that meet the given criteria.
	/// </summary>
	[SuppressMessage(
		"Microsoft.Naming",
		"CA1720:IdentifiersShouldNotContainTypeNames",
		MessageId = "objectType",
		Justification = "This type represents mass update requests, in which the object type is necessary information.")]
	public class MassUpdateByCriteriaRequest : IHasObjectIdentificationCriteria
	{
		/// <summary>
		/// Gets or sets the new updated field values and values to set.
		/// NOTE: the FieldRef may only specify either an Artifact ID or GUID,
		/// and not a name.
		/// Need a minimum of one field to update. If no fields are provided to update, mass update operation will fail.
		/// </summary>
		public IEnumerable<FieldRefValuePair> FieldValues { get; set; }

		/// <summary>
		/// Gets or sets the information that identifies the objects to update.
		/// </summary>
		public ObjectIdentificationCriteria ObjectIdentificationCriteria { get; set; }
	}
}
