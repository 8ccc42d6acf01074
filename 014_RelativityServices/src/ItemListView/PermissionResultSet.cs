/*
 * Groups permission data for an item list page. It holds a permission set for each of five object
 * types and separate yes-or-no flags for single features such as folders, field tree, pivot,
 * sampling, agent operations and application management. Every flag stays false until it is set.
 */
using Relativity.Services.DataContracts.DTOs.ItemListView;

namespace Relativity.Services.ItemListView
{
	public class PermissionResultSet
	{
		public PermissionSetForObjectType Search { get; set; }
		public PermissionSetForObjectType PivotProfile { get; set; }
		public PermissionSetForObjectType Dashboard { get; set; }
		public PermissionSetForObjectType View { get; set; }
		public PermissionSetForObjectType RelativityApplication { get; set; }
		public bool CanViewFolders { get; set; }
		public bool CanViewFieldTree { get; set; }
		public bool CanViewSavedSearches { get; set; }
		public bool CanViewClusters { get; set; }
		public bool CanPreviewDocument { get; set; }
		public bool CanCreateNewInstanceOfActiveType { get; set; }
		public bool CanUsePivot { get; set; }
		public bool CanExportDashboard { get; set; }
		public bool CanUseSampling { get; set; }
		public bool CommunicationAnalysisWidget { get; set; }
		public bool CanUseAgentOperations { get; set; }
		public bool CanManageRelativityApplications { get; set; }
	}
}
