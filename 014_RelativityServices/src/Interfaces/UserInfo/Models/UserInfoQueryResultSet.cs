using System.Collections.Generic;

namespace Relativity.Services.Interfaces.UserInfo.Models
{
	/// <summary>
	/// Represents collection of query result set for user.
	/// </summary>
	public class UserInfoQueryResultSet
	{
		/// <summary>
		/// Gets or sets the Data result set of query.
		/// </summary>
		public IEnumerable<UserInfo> DataResults { get; set; }

		/// <summary>
		/// Gets or sets the query result count.
		/// </summary>
		public int ResultCount { get; set; }

		/// <summary>
		/// Gets or sets the total result count.
		/// </summary>
		public int TotalResultCount { get; set; }

		/// <summary>
		/// Gets or sets the current start index.
		/// </summary>
		public int CurrentStartIndex { get; set; }
    }
}
