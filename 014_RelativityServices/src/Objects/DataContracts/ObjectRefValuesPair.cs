namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;

	/// <summary>
	/// Contains a reference to a particular object together with a list of field values to update the object with.
	/// </summary>
	public class ObjectRefValuesPair
	{
		/// <summary>
		/// Gets or sets the object to update.
		/// </summary>
		public RelativityObjectRef Object { get; set; }

		/// <summary>
		/// Gets or sets the list of values for the respective fields to update the referenced object with.
		/// Null values are accepted.
		/// </summary>
		public IReadOnlyList<object> Values { get; set; }
	}
}
