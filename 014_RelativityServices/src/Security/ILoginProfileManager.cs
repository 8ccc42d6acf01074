namespace Relativity.Services.Security
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Security.Models;

	/// <summary>
	/// The Login Profile Manager contract.
	/// </summary>
	[WebService("Login Profile Manager")]
	[ServiceAudience(Audience.Private)]
	public interface ILoginProfileManager : IDisposable
	{
		/// <summary>
		/// Retrieves the login profile for the specified user.
		/// </summary>
		/// <param name="userId">The user's artifact ID.</param>
		/// <returns>The login profile for the user.</returns>
		/// <exception cref="InvalidOperationException">Thrown when the specified user doesn't exist.</exception>
		Task<LoginProfile> GetLoginProfileAsync(int userId);

		/// <summary>
		/// Saves the provided login profile.
		/// </summary>
		/// <param name="profile">The login profile to save.</param>
		Task SaveLoginProfileAsync(LoginProfile profile);

		/// <summary>
		/// Sets the specified user's password.
		/// </summary>
		/// <param name="userId">The ID of the user whose password is to be set.</param>
		/// <param name="password">The new password.</param>
		/// <remarks>
		/// No restrictions are enforced on the server-side so ensure password complexity is checked prior to calling this method.
		/// </remarks>
		Task SetPasswordAsync(int userId, string password);

		/// <summary>
		/// Sends an invitation to the specified user.
		/// </summary>
		/// <param name="userId">The user's artifact ID.</param>
		Task SendInvitationAsync(int userId);

		/// <summary>
		/// Attempt to send invitations in bulk to multiple users.
		/// </summary>
		/// <param name="userIdList">List of user artifact IDs to invite.</param>
		/// <returns>List of users who failed to have invitations sent.</returns>
		Task<BulkInvitationResponse> SendBulkInvitationAsync(IEnumerable<int> userIdList);

		/// <summary>
		/// Checks to see if the user has been invited to this environment. 
		/// </summary>
		/// <param name="userIdList">List of user artifact IDs to check on.</param>
		/// <returns>Whether the invitation was successfuly verified.</returns>
		Task<BulkInvitationResponse> VerifyBulkInvitationAsync(IEnumerable<int> userIdList);
	}
}
