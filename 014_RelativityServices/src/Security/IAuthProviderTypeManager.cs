namespace Relativity.Services.Security
{
    using System;
	using System.Collections.Generic;
    using System.Threading.Tasks;

    using Relativity.Kepler.Services;
    using Relativity.Services.Security.Models;

    /// <summary>
	///     The Auth Provider Type Manager contract.
	/// </summary>
	[WebService("Auth Provider Type Manager")]
	[ServiceAudience(Audience.Private)]
	public interface IAuthProviderTypeManager : IDisposable
    {
        /// <summary>
		///     Retrieves all auth providers.
		/// </summary>
		/// <returns>List of all configured auth providers.</returns>
		Task<IEnumerable<AuthProviderType>> ReadAllAsync();

        /// <summary>
		///     Retrieves the specified auth provider.
		/// </summary>
        /// <param name="name">The name of the auth provider.</param>
        /// <returns>The requested provider.</returns>
		Task<AuthProviderType> ReadAsync(string name);

        /// <summary>
        /// Updates the specified provider.
        /// </summary>
        /// <param name="name">The name of the auth provider.</param>
        /// <param name="isEnabled">Whether or not the provider should be enabled.</param>
        Task UpdateAsync(string name, bool isEnabled);
	}
}
