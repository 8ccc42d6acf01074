/*
 * Describes the workspace billing payload that KCuraMetric.FromMetric asks the deserializer to
 * build for the workspace billing bucket. WorkspaceBillingMetrics holds license data plus two
 * lists: one WorkspaceBillingMetric per workspace and one WorkspaceUserMetric per user.
 */
using System;
using System.Collections.Generic;

namespace Relativity.Telemetry.DataContracts.Shared
{
	internal class WorkspaceBillingMetrics
	{
		public string RelativityVersion { get; set; }

		public string LicenseType { get; set; }
		
		/// <summary>
		/// LicenseUserCount is a plain int, so an absent value reads as 0. LicenseExpirationDate is
		/// kept as a string and is not parsed.
		/// </summary>
		public int LicenseUserCount { get; set; }

		public string LicenseExpirationDate { get; set; }

		public List<WorkspaceBillingMetric> WorkspaceMetrics { get; set; }

		public List<WorkspaceUserMetric> Users { get; set; }

 		/// <summary>
 		/// Both lists start empty, so a new instance never has a null list.
 		/// </summary>
 		public WorkspaceBillingMetrics()
		{
			this.WorkspaceMetrics = new List<WorkspaceBillingMetric>();
			this.Users = new List<WorkspaceUserMetric>();
		}
	}

	/// <summary>
	/// Per-workspace billing row. Its fields match WorkspaceMetric in the same order, but it lacks
	/// the four Linked sizes and IsRepository.
	/// </summary>
	internal class WorkspaceBillingMetric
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
		/// The counts, sizes and flags are nullable, so a missing value stays null and is told
		/// apart from a real 0 or false.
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
		/// Times, the server offset and the culture are kept as strings as given. No parsing or
		/// time zone conversion happens here.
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
		/// Unlike the list fields of WorkspaceBillingMetrics, this list has no initializer and
		/// stays null until it is set.
		/// </summary>
		public List<int> WorkspaceUserIDs { get; set; }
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
    }
}
