namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents the status of an application statup object's hosting infrastructure.
	/// </summary>
	public class HostingStatusResponse
	{
		/// <summary>
		/// Gets the readiness state of the object as evaluated by service.
		/// </summary>
		public ReadinessState State { get; set; }

		/// <summary>
		/// Gets or sets the message to show when the ReadinessState is NotReady.
		/// </summary>
		public string Message { get; set; }

		/// <summary>
		/// Gets or sets the list of actions.
		/// Populated when state returns NotReady.
		/// </summary>
		public List<Action> Actions { get; set; }
	}
}
