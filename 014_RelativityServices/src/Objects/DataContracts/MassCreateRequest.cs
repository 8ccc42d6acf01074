namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Models a mass create request.
	/// </summary>
	[SuppressMessage(
		"Microsoft.Naming",
		"CA1720:IdentifiersShouldNotContainTypeNames",
		MessageId = "objectType",
		Justification = "This type represents mass create requests, in which the object type is necessary information.")]
	public class MassCreateRequest
	{
		/// <summary>
		/// Gets or sets the object that will become the parent of all created objects.
		/// </summary>
		public RelativityObjectRef ParentObject { get; set; }

		/// <summary>
		/// Gets or sets the object type of all the objects to be created.
		/// </summary>
		public ObjectTypeRef ObjectType { get; set; }

		/// <summary>
		/// Gets or sets the fields of the objects being mass created; only these fields may be
		/// specified when assigning values to the objects being created.
		/// </summary>
		public IReadOnlyList<FieldRef> Fields { get; set; }

		/// <summary>
		/// Gets or sets lists of values being assigned to the new objects. Each element of the
		/// parent collection represents a single object to create, and each element of the child
		/// collections represent a single value to apply to the objects being created (corresponding
		/// to the same element of the Fields property). That is, the first child collection consists
		/// of values to be assigned to each created object's first field, the second child collection consists of
		/// values to be assigned to each created object's second field, and so on.
		/// </summary>
		/// <remarks>
		/// For example, given the following list of field references:
		/// F1, F2, F3
		///
		/// The following list of list of values:
		/// ["a1", "a2", "a3"], ["b1", "b2", "b3"]
		///
		/// Will result in a call to create two objects, with the following values assigned:
		/// F1: "a1", F2: "a2", F3: "a3"
		/// F1: "b1", F2: "b2", F3: "b3"
		/// </remarks>
		[SuppressMessage("System.Diagnostics.CodeAnalysis.SuppressMessage", "CA2227:Collection properties should be read only", Justification = "This is a DTO")]
		public IReadOnlyList<IReadOnlyList<object>> ValueLists { get; set; }
	}
}
