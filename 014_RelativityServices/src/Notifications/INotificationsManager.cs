namespace Relativity.Services.Notifications
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler;
	using Relativity.Kepler.Services;

	/// <summary>
	/// This class is the root interface for the Message of the Day (MOTD) manager object.
	/// Calling OpenConnectionAsync will return an instance of INotificationsManager that the developer can invoke.
	/// </summary>
	[ServiceAudience(Audience.Public)]
	[WebService("Notifications")]
	public interface INotificationsManager : IDisposable
	{

		#region "Methods"

		/// <summary>
		/// Retrieves the currently defined Relativity Message of the Day.
		/// </summary>
		/// <returns>
		/// A Message of the Day refrence object containing the currently
		/// defined Relativity Message of the Day.
		/// </returns>
		Task<MOTDRef> ReadMOTDAsync();
		
		/// <summary>
		/// Updates Message of the Day in the Relativity database.
		/// </summary>
		/// <param name="motd">
		/// The Message Of The Day expressed as a MOTDRef object.
		/// </param>
		Task UpdateMOTDAsync(MOTDRef motd);

		/// <summary>
		/// Permanently dismisses the MOTD for the user.
		/// </summary>
		/// <param name="userId">
		/// The user identifier
		/// </param>
		Task DismissMOTDAsync(int userId);

		/// <summary>
		/// Checks whether the MOTD has been dismissed for this user.
		/// </summary>
		/// <param name="userId">
		/// The user identifier
		/// </param>
		/// <returns>
		/// True if the MOTD has been dismissed.
		/// </returns>
		Task<bool> HasDismissedMOTDAsync(int userId);

		/// <summary>
		/// Checks whether the MOTD is text only
		/// </summary>
		/// 
		/// <returns>
		/// True if the MOTD content is detected to be text only.
		/// </returns>
		Task<bool> IsTextOnlyMOTDAsync();

		#endregion
	}
}
