/*
 * A flat record for one OCR queue entry: queue and set IDs, workspace, priority, submission date,
 * set name and status. No member is nullable, so unset numbers read as 0 and the date as
 * DateTime.MinValue.
 */
namespace Relativity.Services.StaticObject
{
	using System;
	using System.Diagnostics.CodeAnalysis;

    using Relativity.Kepler.Services;

	#region OCRQueueItem

	/// <exclude/>
	public class OCRQueueItem
	{
		public int SetQueueID { get; set; }

		public int WorkspaceArtifactId { get; set; }

		public string WorkspaceName { get; set; }

		public int SetArtifactID { get; set; }

		public int SetArtifactTypeId { get; set; }

		public int Priority { get; set; }

		public DateTime SubmittedDate { get; set; }

		public string OCRSetName { get; set; }

		public string Status { get; set; }
	}
	#endregion



}
