namespace Relativity.Services.Interfaces.Choice.Models
{
	/// <summary>
	/// Result of a mass delete or update. TotalChoices counts the choices affected; Message carries
	/// the outcome text.
	/// </summary>
	public class MassActionChoiceResponse
	{
		/// <summary>
		/// Gets or sets the total number of choices that deleted or updated.
		/// </summary>
		public int TotalChoices { get; set; }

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
