using System.Collections.Generic;
using System.Threading.Tasks;

using Relativity.Kepler.Services;
using Relativity.Services.Permission;

namespace Relativity.Services.PasswordBank
{
	/// <summary>
	/// Provides methods for managing Admin and Workspace Admin Login Pools.
	/// </summary>
	[WebService("PasswordBankManager")]
	[ServiceAudience(Audience.Public)]
	public interface IPasswordBankManager : System.IDisposable
	{
        /// <summary>
        /// Gets a list of the passwords associated with all the LoginPools the caller has access to
        /// </summary>
        /// <param name="workspaceArtifactId">If 0 then it will grab the Admin LoginPool passwords, if this is actaully a workspace it will grab the containing workspace and then any parent workspace passwords it has access to</param>
        /// <returns>The list of passwords for all login pools this caller has access to</returns>
        Task<List<string>> GetAllPasswordsAsync(int workspaceArtifactId);
    }
}
