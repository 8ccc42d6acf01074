/*
 * Per-user entry in the Users list of WorkspaceBillingMetrics. It has every field of UserMetric
 * plus CaseUserID and UsageID.
 */
namespace Relativity.Telemetry.DataContracts.Shared
{
	internal class WorkspaceUserMetric
	{
		public int ArtifactID { get; set; }
		public string CaseUserID { get; set; }
		public string UsageID { get; set; }
		public string RelativityCaseUserName { get; set; }
		public string OriginalEmailAddress { get; set; }
		/// <summary>
		/// The flags are nullable ints rather than bools, so an absent value stays null.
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
}
