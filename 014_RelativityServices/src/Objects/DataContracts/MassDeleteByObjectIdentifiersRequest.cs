namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;

	/// <summary>
	/// Describes a mass delete request that will delete multiple objects specified using references.
	/// </summary>
	public class MassDeleteByObjectIdentifiersRequest
	{
		/// <summary>
		/// Gets or sets the references of the objects that will be deleted.
		/// </summary>
		public IReadOnlyList<RelativityObjectRef> Objects { get; set; }
	}
}
