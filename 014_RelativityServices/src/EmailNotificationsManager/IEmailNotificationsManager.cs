namespace Relativity.Services.EmailNotificationsManager
{
	using System.Threading.Tasks;
	using Kepler.Services;
	using Relativity.Services.DataContracts.DTOs.EmailNotifications;

	/// <summary>
	/// Describes the programmatic interface of the email notification manager.
	/// </summary>
	[WebService("Email Notifications Manager")]
	[ServiceAudience(Audience.Public)]
	public interface IEmailNotificationsManager : System.IDisposable
	{
		/// <summary>
		/// Send email notifications to users.
		/// </summary>
		/// <param name="request"><see cref="EmailNotificationRequest"/></param>
		Task<EmailNotificationResponse> SendEmailNotificationAsync(EmailNotificationRequest request);
	}
}
