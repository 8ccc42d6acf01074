/*
 * A flat record for one branding queue entry, holding queue, production, workspace, set, status,
 * priority, submitter and folder details.
 */
namespace Relativity.Services.StaticObject
{
	using System;
	using System.Diagnostics.CodeAnalysis;

	using Relativity.Kepler.Services;

	#region BrandingQueueItem

	/// <exclude/>
	public class BrandingQueueItem
	{
		public int SetQueueID { get; set; }

		public string ProductionJobID { get; set; }

		public string ProductionName { get; set; }

		public int CaseArtifactID { get; set; }

		public string CaseName { get; set; }

		public int SetArtifactID { get; set; }

		public string Status { get; set; }

		public int Priority { get; set; }

		/// <summary>
		/// The only nullable member here, so it alone can report no value. The other numbers read 0
		/// when unset.
		/// </summary>
		public int? ImagesRemaining { get; set; }

		public DateTime SubmittedDate { get; set; }

		public string SubmittedBy { get; set; }

		public int RootFolderID { get; set; }

        public int WorkspaceUpgradeStatus { get; set; }
	}
	#endregion
}
