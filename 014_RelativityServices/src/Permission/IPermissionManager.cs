using System;
using System.Collections.Generic;
using System.Threading.Tasks;

using Relativity.Services;
using Relativity.Services.Objects.DataContracts;
using Relativity.Kepler.Services;
using Relativity.Services.Group;
using Relativity.Services.User;

namespace Relativity.Services.Permission
{
	/// <summary>
	/// Provides methods for all permissions functionality.
	/// </summary>
	[WebService("Permission Manager")]
	[ServiceAudience(Audience.Public)]
	public interface IPermissionManager : System.IDisposable
	{
		/// <summary>
		/// Get the group selector associated with a group type
		/// </summary>
		Task<GroupSelector> GetAdminGroupSelectorAsync();

		/// <summary>
		/// Add and remove groups from the group type
		/// </summary>
		Task AddRemoveAdminGroupsAsync(GroupSelector groupSelector);

		/// <summary>
		/// Get the group selector associated with a group type
		/// </summary>
		Task<GroupSelector> GetWorkspaceGroupSelectorAsync(int workspaceArtifactID);
	
		/// <summary>
		/// Get the group selector associated with a group type
		/// </summary>
		Task<GroupSelector> GetWorkspaceAndWorkspaceAdminGroupSelectorAsync(int workspaceArtifactID);

		/// <summary>
		/// Add and remove groups from the group type
		/// </summary>
		Task AddRemoveWorkspaceGroupsAsync(int workspaceArtifactID, GroupSelector groupSelector);

		/// <summary>
		/// Get the group selector associated with a group type
		/// </summary>
		Task<GroupSelector> GetItemGroupSelectorAsync(int workspaceArtifactID, int artifactID);

		/// <summary>
		/// Add and remove groups from the group type
		/// </summary>
		Task AddRemoveItemGroupsAsync(int workspaceArtifactID, int artifactID, GroupSelector groupSelector);

		/// <summary>
		/// Get permissions
		/// </summary>
		Task<GroupPermissions> GetAdminGroupPermissionsAsync(GroupRef group);

		/// <summary>
		/// Set permissions
		/// </summary>
		Task SetAdminGroupPermissionsAsync(GroupPermissions groupPermissions);

		/// <summary>
		/// Get permissions
		/// </summary>
		Task<GroupPermissions> GetWorkspaceGroupPermissionsAsync(int workspaceArtifactID, GroupRef group);

		/// <summary>
		/// Set permissions
		/// </summary>
		Task SetWorkspaceGroupPermissionsAsync(int workspaceArtifactID, GroupPermissions groupPermissions);

		/// <summary>
		/// Get permissions
		/// </summary>
		Task<GroupPermissions> GetItemGroupPermissionsAsync(int workspaceArtifactID, int artifactID, GroupRef group);

		/// <summary>
		/// Set permissions
		/// </summary>
		Task SetItemGroupPermissionsAsync(int workspaceArtifactID, GroupPermissions groupPermissions);

		/// <summary>
		/// Get item level security
		/// </summary>
		Task<ItemLevelSecurity> GetItemLevelSecurityAsync(int workspaceArtifactID, int artifactID);

		/// <summary>
		/// Get item level securities
		/// </summary>
		Task<System.Collections.Generic.Dictionary<int, ItemLevelSecurity>> GetItemLevelSecurityListAsync(int workspaceArtifactID, System.Collections.Generic.IEnumerable<int> artifactIDs);

		/// <summary>
		/// Set item level security
		/// </summary>
		Task SetItemLevelSecurityAsync(int workspaceArtifactID, ItemLevelSecurity itemLevelSecurity);

		/// <summary>
		/// Get admin group user members
		/// </summary>
		Task<System.Collections.Generic.List<UserRef>> GetAdminGroupUsersAsync(GroupRef group);

		/// <summary>
		/// Get workspace group user members
		/// </summary>
		Task<System.Collections.Generic.List<UserRef>> GetWorkspaceGroupUsersAsync(int workspaceArtifactID, GroupRef group);

		/// <summary>
		/// Get workspace group user members by workspace group
		/// </summary>
		Task<System.Collections.Generic.List<UserRef>> GetWorkspaceGroupUsersByWorkspaceGroupAsync(int workspaceArtifactID, GroupRef workspaceGroup);

		/// <summary>
		/// Checks if a user is in the group by workspace group
		/// </summary>
		Task<bool> IsUserInWorkspaceGroupAsync(int workspaceArtifactID, UserRef user, GroupRef group);

		/// <summary>
		/// Get item group user members
		/// </summary>
		Task<System.Collections.Generic.List<UserRef>> GetItemGroupUsersAsync(int workspaceArtifactID, int artifactID, GroupRef group);

		// Permission functionality

		/// <summary>
		/// Creates a single Permission given a Permission object.
		/// </summary>
		/// <param name="permissionDTO">The Permission object to use in creating the Permission.</param>
		/// <returns>Artifact ID of the newly created Permission</returns>
		Task<int> CreateSingleAsync(int workspaceArtifactID, Relativity.Services.Permission.Permission permissionDTO);

		/// <summary>
		/// Begins a query that returns a data transfer object (DTO) representing the Permission object's attribute values, for each Permission object that meets the search criteria.
		/// </summary>
		/// <param name="query">The query to execute.</param>
		/// <returns>Query results DTO representing the collection of Permissions that meet the query criteria as well as the token to be used in retrieving subsequent sets of results.</returns>
		Task<PermissionQueryResultSet> QueryAsync(int workspaceArtifactID, Relativity.Services.Query query);

		/// <summary>
		/// 	Begins a query that returns a data transfer object (DTO) representing the Permission object's attribute values, for each Permission object that meets the search criteria.
		/// </summary>
		/// <param name="query">The query to execute.</param>
		/// <param name="length">The maximum number of the Permissions found to return at one time.</param>
		/// <returns>Query results DTO representing the collection of Permissions that meet the query criteria as well as the token to be used in retrieving subsequent sets of results.</returns>
		Task<PermissionQueryResultSet> QueryAsync(int workspaceArtifactID, Relativity.Services.Query query, int length);

		/// <summary>
		/// Retrieves the next set of Permission search results for an existing search query.
		/// </summary>
		/// <param name="queryToken">The token used to identify/access query results (maintained internally)</param>
		/// <param name="start">The one-based index of the first item to retrieve (e.g. 1 to start at the beginning of the result set).</param>
		/// <param name="length">The maximum number of Permissions to retrieve.</param>
		/// <returns>Query results DTO representing the collection of Permissions that meet the query criteria as well as the token to be used in retrieving subsequent sets of results.</returns>
		Task<PermissionQueryResultSet> QuerySubsetAsync(int workspaceArtifactID, string queryToken, int start, int length);

		/// <summary>
		/// Retrieves a Permission object's attribute values from the server.
		/// </summary>
		/// <param name="permissionID">The ID of the Permission whose values are to be read.</param>
		/// <returns>A Permission object representing the requested Permission object's attribute values.</returns>
		Task<Relativity.Services.Permission.Permission> ReadSingleAsync(int workspaceArtifactID, int permissionID);

		/// <summary>
		/// Deletes a single Permission from the Relativity application.
		/// </summary>
		/// <param name="permissionID">The ID of the Permission to delete.</param>
		Task DeleteSingleAsync(int workspaceArtifactID, int permissionID);

		/// <summary>
		/// Updates a single Permission from the Relativity application.
		/// </summary>
		/// <param name="permissionDTO">The complete attribute values to be assigned to the Permission.</param>
		Task UpdateSingleAsync(int workspaceArtifactID, Relativity.Services.Permission.Permission permissionDTO);

		// Permission selected functionality
		/// <summary>
		/// Get permissions selected.
		/// </summary>
		Task<System.Collections.Generic.List<PermissionValue>> GetPermissionSelectedAsync(int workspaceArtifactID, System.Collections.Generic.List<PermissionRef> permissions);

		/// <summary>
		/// Get permissions selected.
		/// </summary>
		Task<System.Collections.Generic.List<PermissionValue>> GetPermissionSelectedAsync(int workspaceArtifactID, System.Collections.Generic.List<PermissionRef> permissions, int artifactID);

		/// <summary>
		/// Get permissions selected.
		/// </summary>
		Task<System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<PermissionValue>>> GetPermissionSelectedListAsync(int workspaceArtifactID, System.Collections.Generic.List<PermissionRef> permissions, System.Collections.Generic.IEnumerable<int> artifactIDs);

		/// <summary>
		/// Get permissions selected for group.
		/// </summary>
		Task<System.Collections.Generic.List<PermissionValue>> GetPermissionSelectedForGroupAsync(int workspaceArtifactID, System.Collections.Generic.List<PermissionRef> permissions, GroupRef group);

		/// <summary>
		/// Get permissions selected for a specified admin group
		/// </summary>
		Task<System.Collections.Generic.List<PermissionDetail>> GetAdminOperationPermissionSelectedListAsync(int workspaceArtifactID, System.Collections.Generic.List<int> permissionIds);

		/// <summary>
		/// Get permissions selected for group.
		/// </summary>
		Task<System.Collections.Generic.List<PermissionValue>> GetPermissionSelectedForGroupAsync(int workspaceArtifactID, System.Collections.Generic.List<PermissionRef> permissions, GroupRef group, int artifactID);

		/// <summary>
		/// Set permissions selected for group.
		/// </summary>
		Task SetPermissionSelectedForGroupAsync(int workspaceArtifactID, System.Collections.Generic.List<PermissionValue> permissionValues, GroupRef group);

		/// <summary>
		/// Set permissions selected for group.
		/// </summary>
		Task SetPermissionSelectedForGroupAsync(int workspaceArtifactID, System.Collections.Generic.List<PermissionValue> permissionValues, GroupRef group, int artifactID);

		// TabVisibility functionality

		/// <summary>
		/// Get Tab visibility
		/// </summary>
		Task<GroupTabVisibility> GetAdminGroupTabVisibilityAsync(int groupArtifactID);

		/// <summary>
		/// Set Tab visibility
		/// </summary>
		Task SetAdminGroupTabVisibilityAsync(GroupTabVisibility tabVisibility);

		/// <summary>
		/// Get Tab visibility
		/// </summary>
		Task<GroupTabVisibility> GetWorkspaceGroupTabVisibilityAsync(int workspaceArtifactID, int groupArtifactID);

		/// <summary>
		/// Set Tab visibility
		/// </summary>
		Task SetWorkspaceGroupTabVisibilityAsync(int workspaceArtifactID, GroupTabVisibility tabVisibility);
	}
}
