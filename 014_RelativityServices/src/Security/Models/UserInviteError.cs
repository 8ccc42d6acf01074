using System;

namespace Relativity.Services.Security.Models
{
	/// <summary>
	/// Contains the information about the reason why the system failed to proces user invite.
	/// </summary>
	public class UserInviteError
	{
		/// <summary>
		/// Gets or sets the user identifier in Relativity.Core.
		/// </summary>
		/// <value>
		/// The user identifier.
		/// </value>
		public int UserId { get; set; }

		/// <summary>
		/// Gets or sets the exception.
		/// </summary>
		/// <value>
		/// The exception.
		/// </value>
		public Exception Exception { get; set; }

		/// <summary>
		/// Gets or sets the status code.
		/// </summary>
		/// <value>
		/// The status code of the result.
		/// </value>
		public System.Net.HttpStatusCode StatusCode { get; set; }
	}
}
