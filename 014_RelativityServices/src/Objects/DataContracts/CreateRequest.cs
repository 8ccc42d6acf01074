namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;

	/// <summary>
	/// Contains information about object to be created, including its type and values of its fields.
	/// </summary>
	public class CreateRequest
	{
		/// <summary>
		/// Gets or sets the parent object of the new object.
		/// </summary>
		public RelativityObjectRef ParentObject { get; set; }

		/// <summary>
		/// Gets or sets the object type of the new object.
		/// </summary>
		public ObjectTypeRef ObjectType { get; set; }

		/// <summary>
		/// Gets or sets the field values of the new object.
		/// </summary>
		public IEnumerable<FieldRefValuePair> FieldValues { get; set; }
	}
}
