/*
 * A flat record for one worker-manager queue entry. Nearly every member is nullable, so a missing
 * value stays distinct from zero. SetArtifactTypeId is the one non-nullable number and reads 0
 * when unset. The queue ID is a string, while JobId is a nullable long.
 */
namespace Relativity.Services.StaticObject
{
	using System;
	using System.Diagnostics.CodeAnalysis;

	#region WorkerManagerQueueItem

	/// <exclude/>
	public class WorkerManagerQueueItem
	{
		public string WorkerManagerQueueId { get; set; }

		public int? WorkspaceArtifactId { get; set; }

		public string WorkspaceName { get; set; }

		public int? SetArtifactId { get; set; }

		public int SetArtifactTypeId { get; set; }

		public int? DataSourceArtifactId { get; set; }

		public string SetName { get; set; }

		public string DataSourceName { get; set; }

		public string JobType { get; set; }

		public string Status { get; set; }

		/// <summary>
		/// A nullable long, so a count too large for an int still fits.
		/// </summary>
		public long? DocumentsRemaining { get; set; }

		public long? JobId { get; set; }

		public int? Priority { get; set; }

		public DateTime? SubmittedDate { get; set; }

		public string SubmittedBy { get; set; }

		public bool? IsPaused { get; set; }

		public DateTime? TimePaused { get; set; }

		public int? FailedAttempts { get; set; }

		public int? RootFolderId { get; set; }

		public string ServerName { get; set; }

		public string ServerUrl { get; set; }

		public int? ServerArtifactId { get; set; }

		public int? WorkspaceUpgradeStatus { get; set; }
	}

	#endregion

}
