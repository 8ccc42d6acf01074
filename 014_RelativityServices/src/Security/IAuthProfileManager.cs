namespace Relativity.Services.Security
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Security.Models;

	/// <summary>
	///     The Auth Profile Manager contract.
	/// </summary>
	[WebService("Auth Profile Manager")]
	[ServiceAudience(Audience.Private)]
	public interface IAuthProfileManager : IDisposable
	{
		/// <summary>
		/// Retrieves the global auth profile.
		/// </summary>
		/// <returns>The global auth profile.</returns>
		Task<AuthProfile> GetGlobalProfileAsync();

		/// <summary>
		/// Saves the provided auth profile as the new global profile.
		/// </summary>
		/// <param name="profile">The new authentication profile.</param>
		Task SaveProfileAsync(AuthProfile profile);
	}
}
