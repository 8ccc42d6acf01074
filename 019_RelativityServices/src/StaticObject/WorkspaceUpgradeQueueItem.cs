/*
 * A flat record for one workspace upgrade queue entry, with two parallel tracks, one for the
 * workspace upgrade and one for the store upgrade. Each track has a status ID and name and a
 * progress number paired with a WorkspaceUpgradeQueueProgressType. Priority is a string, while
 * Order, the error IDs and the done and to-do counts are nullable.
 */
namespace Relativity.Services.StaticObject
{
	using System.Diagnostics.CodeAnalysis;

	#region WorkspaceUpgradeQueueItem

	/// <exclude/>
	public class WorkspaceUpgradeQueueItem
	{
		public int WorkspaceArtifactID { get; set; }
		
		public string WorkspaceName { get; set; }

		public int UpgradeStatusID { get; set; }
		
		public string UpgradeStatusName { get; set; }

		public string Priority { get; set; }

		public int? Order { get; set; }

		public string WorkspaceStatus { get; set; }

		public string CurrentRelativityVersion { get; set; }

        public string CurrentCoreRelativityVersion { get; set; }

		public string WorkspaceVersionStatus { get; set; }

		public int? StoreUpgradeStatusID { get; set; }

		public string StoreUpgradeStatusName { get; set; }
		
		public int? StoreErrorID { get; set; }

		public string CurrentStoreVersion { get; set; }

		public int RootFolderID { get; set; }
		
		public int? ErrorID { get; set; }

		public int? DoneCount { get; set; }

		public int? ToDoCount { get; set; }

		public int UpgradeStatusProgress { get; set; }

		public WorkspaceUpgradeQueueProgressType UpgradeStatusProgressType { get; set; }

		public int StoreUpgradeStatusProgress { get; set; }

		public WorkspaceUpgradeQueueProgressType StoreUpgradeStatusProgressType { get; set; }
	}
	#endregion

}
