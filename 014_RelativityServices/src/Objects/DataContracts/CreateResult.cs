namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Contains information about an object was created.
	/// </summary>
	public class CreateResult
	{
		/// <summary>
		/// Gets or sets the object that was created.
		/// </summary>
		public RelativityObject Object { get; set; }

		/// <summary>
		/// Gets or sets the list of status of each event handler that executed during operation.
		/// </summary>
		[SuppressMessage("Relativity.CodeQuality", "RELA2010: Data Transfer Objects (DTOs) cannot have Inline or Explicit instantiations", Justification = "This warning does not apply to client side implementation")]
		public List<EventHandlerStatus> EventHandlerStatuses { get; set; } = new List<EventHandlerStatus>();
	}
}
