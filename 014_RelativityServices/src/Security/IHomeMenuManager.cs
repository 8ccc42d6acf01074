namespace Relativity.Services.Security
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Security.Models;

	/// <summary>
	/// This interface defines capability of the HomeMenuManager,
	/// which is responsible for organizing the site settings on the right menu of Home
	/// to specific sections for the UI.
	/// </summary>
	[WebService("Home Menu Manager")]
	[ServiceAudience(Audience.Public)]
	public interface IHomeMenuManager : IDisposable
	{
	    /// <summary>
	    /// Retrieves site menu data
	    /// </summary>
	    /// <returns>HomeMenu data as <see cref="HomeMenuModel"/> object.
	    /// This data includes data related to sections (<see cref="Section"/>) which each contans links (<see cref="Link"/>).
		/// Within each section there is also a security classifier to control visiblility <see cref="BasicSecurityType"/>.
		/// Finally, within each Link there is also a security classifier to control visibility <see cref="SettingsSecurityType"/>.
		/// </returns>
		/// <exception cref="Exception">
		/// A general exception that can be thrown from multiple scenarios includes: 
        /// User does not have VIEW permissions to the workspace. (needed in order to access DTSearch)
        /// User does not have VIEW permissions to all workspace tabs.
        /// User does not have at least one AdminOperations permission.
        /// Admin Portal Api has not been set up on the client side its correct value 
        /// </exception>
        Task<HomeMenuModel> GetHomeMenuAsync();
	}
}
