using System.Collections.Generic;

namespace Relativity.Services.DataContracts.DTOs.EmailNotifications
{
	/// <summary>
	/// Contains the status of email sent.
	/// </summary>
	public class EmailNotificationResponse
	{
		/// <summary>
		/// Represents list of status of email sent for each recipient along with message if email send fails.
		/// </summary>
		public IEnumerable<EmailNotificationStatus> EmailNotifications { get; set; }
	}
}
