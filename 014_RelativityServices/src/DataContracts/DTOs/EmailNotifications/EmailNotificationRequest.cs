using System.Collections.Generic;
using System.Linq;

namespace Relativity.Services.DataContracts.DTOs.EmailNotifications
{
	/// <summary>
	/// Represents request object to send email.
	/// </summary>
	public class EmailNotificationRequest
	{
		/// <summary>
		/// Represents sender of email.
		/// </summary>
		public string Sender { get; set; }

		/// <summary>
		/// Represents recipients of email to whom message is intended to deliver.
		/// </summary>
		public IEnumerable<string> Recipients { get; set; } = Enumerable.Empty<string>();

		/// <summary>
		/// Represents subject of email.
		/// </summary>
		public string Subject { get; set; }

		/// <summary>
		/// Represents content body of email.
		/// </summary>
		public string Body { get; set; }

		/// <summary>
		/// Returns or sets a value indicating whether email body is in HTML format.
		/// </summary>
		public bool IsBodyHtml { get; set; }
	}
}
