namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;

	/// <summary>
	/// Describes a mass update request that will update multiple objects specified using references to all have the same values in their fields.
	/// </summary>
	public class MassUpdateByObjectIdentifiersRequest
	{
		/// <summary>
		/// Gets or sets references to the objects to be updated.
		/// </summary>
		public IReadOnlyList<RelativityObjectRef> Objects { get; set; }

		/// <summary>
		/// Gets or sets the new updated field values and values to set.
		/// NOTE: the FieldRef may only specify either an Artifact ID or GUID,
		/// and not a name.
		/// </summary>
		public IEnumerable<FieldRefValuePair> FieldValues { get; set; }
	}
}
