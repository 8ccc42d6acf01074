/*
 * Describes the workspace case-statistics payload that KCuraMetric.FromMetric asks the
 * deserializer to build for that bucket. WorkspaceMetricList holds license data and a list of
 * WorkspaceMetric rows, one per workspace.
 */
using System;
using System.Collections.Generic;

namespace Relativity.Telemetry.DataContracts.Shared
{
	/// <summary>
	/// Per-workspace usage row. It has every field of WorkspaceBillingMetric in the same order,
	/// plus four Linked size fields and IsRepository at the end.
	/// </summary>
	internal class WorkspaceMetric
	{
		/// <summary>
		/// CaseArtifactID and WorkspaceGuid are not nullable, so when unset they read as 0 and an
		/// all-zero GUID.
		/// </summary>
		public int CaseArtifactID { get; set; }

		public Guid WorkspaceGuid { get; set; }

		public string RelativityCaseName { get; set; }

		public string YearMonth { get; set; }

		public string UsageID { get; set; }

		public string CaseID { get; set; }

		public string Name { get; set; }

		public string Status { get; set; }

		public string PeakStatus { get; set; }

		public string ClientStatus { get; set; }

		public string ActivityStatus { get; set; }

		public string ArchiveStatus { get; set; }

		/// <summary>
		/// The counts and sizes are nullable, so a missing value stays null instead of becoming 0.
		/// </summary>
		public long? FileCount { get; set; }

		public double? FileSize { get; set; }

		public double? LDFSize { get; set; }

		public double? MDFSize { get; set; }

		public double? SQLFtSize { get; set; }

		public double? DtSearchIndexSize { get; set; }

        public string TenantName { get; set; }

        public int? TenantClientArtifactID { get; set; }
        
        public long? DocumentCount { get; set; }

		public double? CANativeSizeGB { get; set; }

		public long? CANativeDocuments { get; set; }

		public long? CATotalDocuments { get; set; }

		public long? CAImageDocuments { get; set; }

		public long? CATextOnlyDocuments { get; set; }

		public string PriorCAYearMonth { get; set; }

		public double? PriorCANativeSizeGB { get; set; }

		public long? PriorCANativeDocuments { get; set; }

		public long? PriorCATotalDocuments { get; set; }

		public long? PriorCAImageDocuments { get; set; }

		public long? PriorCATextOnlyDocuments { get; set; }

		public bool? RipPushedDocuments { get; set; }

		public bool? EcaApplicationInstalled { get; set; }

        /// <summary>
        /// Time fields are plain strings and are kept exactly as given.
        /// </summary>
        public string TimeExecuted { get; set; }

        public string TimeExecutedUTC { get; set; }

		public string DataGeneratedUTC { get; set; }

		public string ServerOffset { get; set; }

		public string ServerCulture { get; set; }


        public int? ClientArtifactID { get; set; }

        public string ClientName { get; set; }

        public int? MatterArtifactID { get; set; }

        public string MatterName { get; set; }

        /// <summary>
        /// No initializer sets this list, so it is null unless it is assigned.
        /// </summary>
        public List<int> WorkspaceUserIDs {get; set;}

        public long? DocumentCountTextOnly { get; set; }

        public double? TotalBillableFileSize { get; set; }

        public double? DataGridFileSize { get; set; }

        public double? AuditSize { get; set; }

        public long? AuditRecordCount { get; set; }

        public double? ImageFileSize { get; set; }

        public double? NativeFileSize { get; set; }

        public double? ProductionFileSize { get; set; }

        public long? CurrentFileCount { get; set; }

        public double? CurrentFileSize { get; set; }

        public double? CurrentBillableFileSize { get; set; }

        public double? CurrentNativeFileSize { get; set; }

        public double? CurrentImageFileSize { get; set; }

        public double? CurrentProductionFileSize { get; set; }

        public long? CurrentDocumentCountTextOnly { get; set; }

        public double? CurrentDataGridFileSize { get; set; }

        /// <summary>
        /// These four Linked sizes appear only on this row type and not on WorkspaceBillingMetric.
        /// </summary>
        public double? LinkedCurrentBillableFileSize { get; set; }

        public double? LinkedCurrentNativeFileSize { get; set; }

        public double? LinkedCurrentImageFileSize { get; set; }

        public double? LinkedCurrentProductionFileSize { get; set; }

        /// <summary>
        /// IsRepository is a nullable bool, so a missing value stays null and is told apart from
        /// false.
        /// </summary>
        public bool? IsRepository { get; set; }
    }

    /// <summary>
    /// Unlike WorkspaceBillingMetrics, this wrapper has no Users list. It carries only license
    /// fields and workspace rows.
    /// </summary>
    internal class WorkspaceMetricList
	{
		public string RelativityVersion { get; set; }

		public string LicenseType { get; set; }

		public int LicenseUserCount { get; set; }

		public string LicenseExpirationDate { get; set; }

		public List<WorkspaceMetric> WorkspaceList { get; set; }

		public WorkspaceMetricList()
		{
			// The workspace list starts empty, so a new instance never has a null list.
			this.WorkspaceList = new List<WorkspaceMetric>();
		}
	}
}
