namespace Relativity.Services.DataContracts.DTOs.EmailNotifications
{
	/// <summary>
	/// Represents status of email sent for each email recipient.
	/// </summary>
	public class EmailNotificationStatus
	{
		/// <summary>
		/// Represents email recipient.
		/// </summary>
		public string Recipient { get; set; }

		/// <summary>
		/// Represents whether email is sent or not.
		/// </summary>
		public bool IsSent { get; set; }

		/// <summary>
		/// Represents exception message if email sending fails.
		/// </summary>
		public string Message { get; set; }
	}
}
