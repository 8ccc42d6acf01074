/*
 * Defines user entries and the list that wraps them. UserMetricList is the type
 * KCuraMetric.FromMetric asks the deserializer to build for the user case-statistics bucket.
 */
namespace Relativity.Telemetry.DataContracts.Shared
{
	internal class UserMetric
	{
		public int ArtifactID { get; set; }
		public string RelativityCaseUserName { get; set; }
		public string OriginalEmailAddress { get; set; }
		/// <summary>
		/// The flag fields are nullable ints, not bools, so a missing value stays null instead of
		/// reading as 0.
		/// </summary>
		public int? Flag { get; set; }
		public int? IsSystemAdmin { get; set; }
		public int? LoggedInThisMonth { get; set; }
		public string LastLogin { get; set; }
		public string LastLoginUTC { get; set; }
		public string TimeExecuted { get; set; }
		public string TimeExecutedUTC { get; set; }
		public string ReplaceUserNameWithHashValue { get; set; }
        public string TenantName { get; set; }
        public int? TenantClientArtifactID { get; set; }
	}

	internal class UserMetricList
	{
		public System.Collections.Generic.List<UserMetric> UserList { get; set; }

		public UserMetricList()
		{
			// A new instance starts with an empty list, so a fresh UserMetricList is never
			// null-listed.
			this.UserList = new System.Collections.Generic.List<UserMetric>();
		}
	}
}
