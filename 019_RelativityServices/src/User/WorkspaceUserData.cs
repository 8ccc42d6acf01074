/*
 * Reports the logged-in user ID, the active users as an array, and a nullable flag for reaching
 * the user limit.
 */
namespace Relativity.Services.User
{
	using System.Diagnostics.CodeAnalysis;

	using Relativity.Kepler.Services;

	#region WorkspaceUserData

	/// <exclude/>
	public class WorkspaceUserData
	{
        public int LoggedInUserID { get; set; }

        public UserRef[] ActiveUsers { get; set; }

        public bool? MaxNumberOfUsersReached { get; set; }
	}

	#endregion

}
