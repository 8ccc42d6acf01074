namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;

	/// <summary>
	/// Contains both a reference to the object to update by type with a guid or artifactID and the fields to update.
	/// </summary>
	public class UpdateRequest
	{
		/// <summary>
		/// Gets or sets the object to update by type and artifactID.
		/// </summary>
		public RelativityObjectRef Object { get; set; }

		/// <summary>
		/// Gets or sets the field values to update on the object. NOTE: the FieldRef may only specify either an artifact ID or a type, and not a name.
		/// </summary>
		public IEnumerable<FieldRefValuePair> FieldValues { get; set; }

		/// <summary>
		/// Gets or sets the object version token retrieved during object read operation. If this value is included and does not match the current version of the object being updated, the object won't be overwritten.
		/// This is an optional field. Omit this field if the caller wants to override all updates made after the version when they started working on this object.
		/// </summary>
		public string ObjectVersionToken { get; set; }
	}
}
