namespace Relativity.Services.StaticObject
{
	/// <summary>
	/// The single result object for a Permissions filter.
	/// </summary>
	public class PermissionResultSet
	{
		/// <summary>
		/// Bool indicating if the user can change queue priority.
		/// </summary>
		public bool CanChangeQueuePriority { get; set; }

		/// <summary>
		/// Bool indicating if the user can access server tab.
		/// </summary>
		public bool CanAccessServerTab { get; set; }

		/// <summary>
		/// Bool indicating if the user can force another user to logout.
		/// </summary>
		public bool CanForceUserLogout { get; set; }

		/// <summary>
		/// Bool indicating if the user can send messages to other Relativity users.
		/// </summary>
		public bool CanSendMessage { get; set; }
	}
}
