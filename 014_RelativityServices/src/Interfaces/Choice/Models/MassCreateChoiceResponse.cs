using System.Collections.Generic;

namespace Relativity.Services.Interfaces.Choice.Models
{
	/// <summary>
	/// ChoicesCreated lists only the choices that were successfully created, each with its parent,
	/// so a partial success can be detected.
	/// </summary>
	public class MassCreateChoiceResponse
	{
		/// <summary>
		/// Gets or sets the Choices successfully created
		/// </summary>
		public List<MassCreatedChoice> ChoicesCreated { get; set; }

		/// <summary>
		/// Gets or sets if action is successfull or not
		/// </summary>
		public bool Success { get; set; }

		/// <summary>
		/// Gets or sets the message for action that performed..
		/// </summary>
		public string Message { get; set; }
	}
}
