namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;

	/// <summary>
	/// Contains both a reference to the object to retrieve by type with a guid or artifact id and the fields to retrieve.
	/// </summary>
	public class ReadRequest
	{
		/// <summary>
		/// Gets or sets the object to retrieve by type and artifactID.
		/// </summary>
		public RelativityObjectRef Object { get; set; }

		/// <summary>
		/// Gets or sets the fields to retrieve from the existing object. Name cannot be used as FieldRef in this instance. You may use all(*) to retrieve all fields.
		/// </summary>
		public IEnumerable<FieldRef> Fields { get; set; }
	}
}
