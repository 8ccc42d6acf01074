namespace Relativity.Services.User
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;

	/// <summary>
	/// User Manager service.
	/// </summary>
	[WebService("User Manager")]
	[ServiceAudience(Audience.Private)]
	public interface IUserManager : IDisposable
	{
		/// <summary>
		/// Retrieves the current user.
		/// </summary>
		/// <param name="workspaceId">The workspace ID.</param>
		Task<User> RetrieveCurrentAsync(int workspaceId);

		/// <summary>
		/// Retrieves the ACL user ID of the current user.
		/// </summary>
		/// <param name="workspaceId">The workspace ID.</param>
		Task<int> RetrieveCurrentAclUserIdAsync(int workspaceId);

		/// <summary>
		/// Retrieves all users, including deleted ones.
		/// </summary>
		/// <param name="workspaceId">The workspace ID.</param>
		Task<WorkspaceUserData> RetrieveAllAndDeletedAsync(int workspaceId);

		/// <summary>
		/// Retrieves all users.
		/// </summary>
		/// <param name="workspaceId">The workspace ID.</param>
		Task<WorkspaceUserData> RetrieveAllAsync(int workspaceId);

		/// <summary>
		/// Retrieves all active users.
		/// </summary>
		/// <param name="workspaceId">The workspace ID.</param>
		Task<WorkspaceUserData> RetrieveAllActiveAsync(int workspaceId);

		/// <summary>
		/// Retrieves all active users.
		/// </summary>
		/// <param name="workspaceId">The workspace ID.</param>
		/// <param name="includeCurrentUser">Whether to include the current user.</param>
		Task<WorkspaceUserData> RetrieveAllActiveAsync(int workspaceId, bool includeCurrentUser);

		/// <summary>
		/// Retrieves all users with access to the instance.
		/// </summary>
		Task<WorkspaceUserData> RetrieveAllWithRelativityAccessAsync();

		/// <summary>
		/// Retrieves all users with access to the instance.
		/// </summary>
		/// <param name="workspaceId">The workspace ID.</param>
		Task<WorkspaceUserData> RetrieveAllWithRelativityAccessAsync(int workspaceId);

		/// <summary>
		/// Retrieves active users up to a limit.
		/// </summary>
		/// <param name="workspaceId">The workspace ID.</param>
		Task<WorkspaceUserData> RetrieveAllActiveWithLimitAsync(int workspaceId);

		/// <summary>
		/// Retrieves active users up to a limit.
		/// </summary>
		/// <param name="workspaceId">The workspace ID.</param>
		/// <param name="includeCurrentUser">Whether to include the current user.</param>
		Task<WorkspaceUserData> RetrieveAllActiveWithLimitAsync(int workspaceId, bool includeCurrentUser);
	}
}
