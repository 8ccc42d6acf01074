/*
 * A flat record for one production queue entry: job ID and name, workspace and case name, set,
 * status, job type, priority, submission details, root folder and queue ID. No member is nullable,
 * so unset numbers read as 0.
 */
namespace Relativity.Services.StaticObject
{
	using System;
	using System.Diagnostics.CodeAnalysis;

	using Relativity.Kepler.Services;

	/// <exclude/>
	#region ProductionQueueItem

	public class ProductionQueueItem
	{
		/// <summary>
		/// The job ID is held as a string, while SetQueueID below is an int.
		/// </summary>
		public string ProductionJobID { get; set; }

		public string ProductionName { get; set; }

		public int WorkspaceArtifactID { get; set; }

		public string CaseName { get; set; }

		public int SetArtifactID { get; set; }

		public string Status { get; set; }

		public string JobTypeName { get; set; }

		public int Priority { get; set; }

		public DateTime SubmittedDate { get; set; }

		public string SubmittedBy { get; set; }

		public int RootFolderID { get; set; }

		public int WorkspaceUpgradeStatus { get; set; }

		public int SetQueueID { get; set; }
	}
	#endregion
}
