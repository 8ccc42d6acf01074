/*
 * A flat record for one user status row: identity, email, current case, client, web server, last
 * update time, session token and message. All string members start null.
 */
namespace Relativity.Services.StaticObject
{
	using System;
	using System.Diagnostics.CodeAnalysis;

	using Relativity.Kepler.Services;

	#region UserStatusListItem

	/// <exclude/>
	public class UserStatusListItem
	{
		public int UserId { get; set; }

		public string UserName { get; set; }

		public string EmailAddress { get; set; }

		public string CurrentCase { get; set; }

		public string ClientName { get; set; }

		public string WebServer { get; set; }

		public DateTime LastUpdateDateTime { get; set; }

		public string SessionToken { get; set; }

        public string Message { get; set; }
	}
	#endregion
}
