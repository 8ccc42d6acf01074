namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Contains references to objects to update together with lists of field references and field values pairing the field references up to the objects being updated.
	/// </summary>
	public class MassUpdatePerObjectsRequest
	{
		/// <summary>
		/// Gets or sets the field references to update with respect to the objects specified in the request.
		/// </summary>
		public IReadOnlyList<FieldRef> Fields { get; set; }

		/// <summary>
		/// Gets or sets the array of object to update (each element is list of values to update object with).
		/// ObjectValues[0] is object to update with values described with Fields[0].
		/// NOTE: the FieldRef may only specify either an Artifact ID or GUID,
		/// and not a name.
		/// </summary>
		[SuppressMessage("System.Diagnostics.CodeAnalysis.SuppressMessage", "CA2227:Collection properties should be read only", Justification = "This is a DTO")]
		public IReadOnlyList<ObjectRefValuesPair> ObjectValues { get; set; }
	}
}
