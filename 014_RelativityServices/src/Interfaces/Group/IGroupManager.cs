using Relativity.Kepler.Services;
using Relativity.Services.DataContracts.DTOs;
using Relativity.Services.Interfaces.Group.Models;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.Objects.DataContracts;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Action = Relativity.Services.Interfaces.Shared.Models.Action;

namespace Relativity.Services.Interfaces.Group
{
	/// <summary>
	/// This is the Group Manager service, used to manage groups in Relativity.
	/// </summary>
	[WebService("Group Manager")]
	[ServiceAudience(Audience.Public)]
	[RoutePrefix("workspace")]
	public interface IGroupManager : IDisposable
	{
		/// <summary>
		/// Create a user group in a specific Relativity instance
		/// </summary>
		/// <param name="groupRequest">The group object to create</param>
		[HttpPost]
		[Route("-1/groups")]
		Task<Services.Interfaces.Group.Models.GroupResponse> CreateAsync(GroupRequest groupRequest);

		/// <summary>
		/// Read a user group by ID
		/// </summary>
		/// <param name="groupID">The ID of the user group</param>
		[HttpGet]
		[Route("-1/groups/{groupID:int}")]
		Task<Services.Interfaces.Group.Models.GroupResponse> ReadAsync(int groupID);

		/// <summary>
		/// Read a user group by ID
		/// </summary>
		/// <param name="groupID">The ID of the group to read</param>
		/// <param name="includeMetadata">Includes the metadata when true.</param>
		/// <param name="includeActions">Includes the actions the user can take with the Group when true</param>
		[HttpGet]
		[Route("-1/groups/{groupID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<Services.Interfaces.Group.Models.GroupResponse> ReadAsync(int groupID, bool includeMetadata, bool includeActions);

		/// <inheritdoc cref="UpdateAsync(int,Relativity.Services.Interfaces.Group.Models.GroupRequest,System.DateTime,System.Threading.CancellationToken,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPut]
		[Route("-1/groups/{groupID:int}")]
		Task<Services.Interfaces.Group.Models.GroupResponse> UpdateAsync(int groupID, GroupRequest groupRequest);

		/// <inheritdoc cref="UpdateAsync(int,Relativity.Services.Interfaces.Group.Models.GroupRequest,System.DateTime,System.Threading.CancellationToken,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPut]
		[Route("-1/groups/{groupID:int}")]
		Task<Services.Interfaces.Group.Models.GroupResponse> UpdateAsync(int groupID, GroupRequest groupRequest,
		                                                                 IProgress<ProgressReport> progress);

		/// <inheritdoc cref="UpdateAsync(int,Relativity.Services.Interfaces.Group.Models.GroupRequest,System.DateTime,System.Threading.CancellationToken,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPut]
		[Route("-1/groups/{groupID:int}")]
		Task<Services.Interfaces.Group.Models.GroupResponse> UpdateAsync(int groupID, GroupRequest groupRequest,
		                                                                 CancellationToken cancel,
		                                                                 IProgress<ProgressReport> progress);

		/// <inheritdoc cref="UpdateAsync(int,Relativity.Services.Interfaces.Group.Models.GroupRequest,System.DateTime,System.Threading.CancellationToken,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPut]
		[Route("-1/groups/{groupID:int}")]
		Task<Services.Interfaces.Group.Models.GroupResponse> UpdateAsync(int groupID, GroupRequest groupRequest,
		                                                                 DateTime lastModifiedOn);

		/// <inheritdoc cref="UpdateAsync(int,Relativity.Services.Interfaces.Group.Models.GroupRequest,System.DateTime,System.Threading.CancellationToken,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPut]
		[Route("-1/groups/{groupID:int}")]
		Task<Services.Interfaces.Group.Models.GroupResponse> UpdateAsync(int groupID, GroupRequest groupRequest,
		                                                                 DateTime lastModifiedOn,
		                                                                 IProgress<ProgressReport> progress);

		/// <summary>
		/// Update the group with the specified ID
		/// </summary>
		/// <param name="groupID">The ID of the group to update</param>
		/// <param name="groupRequest">The group object to update</param>
		/// <param name="lastModifiedOn">The last date and time that the group was modified</param>
		/// <param name="cancel">A token which can be canceled to stop execution</param>
		/// <param name="progress">Reports the current progress of the task</param>
		[HttpPut]
		[Route("-1/groups/{groupID:int}")]
		Task<Services.Interfaces.Group.Models.GroupResponse> UpdateAsync(int groupID, GroupRequest groupRequest,
		                                                                 DateTime lastModifiedOn, CancellationToken cancel,
		                                                                 IProgress<ProgressReport> progress);


		/// <inheritdoc cref="DeleteAsync(int,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpDelete]
		[Route("-1/groups/{groupID:int}")]
		Task DeleteAsync(int groupID);

		/// <summary>
		/// Delete the group with the specified ID
		/// </summary>
		/// <param name="groupID">The ID of the group to delete</param>
		/// <param name="progress">Reports the current progress of the task</param>
		[HttpDelete]
		[Route("-1/groups/{groupID:int}")]
		Task DeleteAsync(int groupID, IProgress<ProgressReport> progress);

		/// <inheritdoc cref="DeleteAsync(int,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpDelete]
		[Route("-1/groups/{groupID:int}")]
		Task DeleteAsync(int groupID, CancellationToken cancel,
		                 IProgress<ProgressReport> progress);


		/// <inheritdoc cref="QueryMembersAsync(Relativity.Services.Objects.DataContracts.QueryRequest,int,int,int,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/query-associated")]
		Task<QueryResultSlim> QueryMembersAsync(Objects.DataContracts.QueryRequest request, int start, int length, int groupID);

		/// <summary>
		/// Query all the members of the specified group.
		/// </summary>
		/// <param name="request">The type of object to query.</param>
		/// <param name="start">The offset from 0 to start returning results. This allows for pagination
		/// and UI scrolling.</param>
		/// <param name="length">The maximum number of results to return.</param>
		/// <param name="groupID">The ID of the group to return users for</param>
		/// <param name="progress">Reports the current progress of the task.</param>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/query-associated")]
		Task<QueryResultSlim> QueryMembersAsync(Objects.DataContracts.QueryRequest request, int start, int length, int groupID,
		                                        IProgress<ProgressReport> progress);


		/// <inheritdoc cref="QueryMembersAsync(Relativity.Services.Objects.DataContracts.QueryRequest,int,int,int,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/query-associated")]
		Task<QueryResultSlim> QueryMembersAsync(Objects.DataContracts.QueryRequest request, int start, int length, int groupID,
		                                        CancellationToken cancel, IProgress<ProgressReport> progress);


		/// <inheritdoc cref="AddMembersAsync(int,System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/add")]
		Task AddMembersAsync(int groupID, List<ObjectIdentifier> users);

		/// <summary>
		/// Adds the specified users to the group.
		/// </summary>
		/// <param name="groupID">The ID of the group to add users to.</param>
		/// <param name="users">The users to add to the group.</param>
		/// <param name="progress">Reports the current progress of the task.</param>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/add")]
		Task AddMembersAsync(int groupID, List<ObjectIdentifier> users, IProgress<ProgressReport> progress);

		/// <inheritdoc cref="AddMembersAsync(int,System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/add")]
		Task AddMembersAsync(int groupID, List<ObjectIdentifier> users, CancellationToken cancel,
		                     IProgress<ProgressReport> progress);


		/// <inheritdoc cref="AddMembersAsync(int,System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/add")]
		Task AddMembersAsync(int groupID, ObjectIdentifier user);


		/// <inheritdoc cref="RemoveMembersAsync(int,System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/remove")]
		Task RemoveMembersAsync(int groupID, List<ObjectIdentifier> users);

		/// <summary>
		/// Removes the specified users from the group.
		/// </summary>
		/// <param name="groupID">The ID of the group to remove users from.</param>
		/// <param name="users">The users to remove from the group.</param>
		/// <param name="progress">Reports the current progress of the task.</param>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/remove")]
		Task RemoveMembersAsync(int groupID, List<ObjectIdentifier> users, IProgress<ProgressReport> progress);

		/// <inheritdoc cref="RemoveMembersAsync(int,System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/remove")]
		Task RemoveMembersAsync(int groupID, List<ObjectIdentifier> users,
		                        CancellationToken cancel,
		                        IProgress<ProgressReport> progress);


		/// <inheritdoc cref="RemoveMembersAsync(int,System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/members/remove")]
		Task RemoveMembersAsync(int groupID, ObjectIdentifier user);
		
		/// <inheritdoc cref="QueryGroupsByUserAsync(Relativity.Services.Objects.DataContracts.QueryRequest,int,int,int,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/query-by-user/{userID:int}")]
		Task<QueryResultSlim> QueryGroupsByUserAsync(Objects.DataContracts.QueryRequest request, int start, int length,
		                                             int userID);

		
		/// <summary>
		/// Query the groups that the user belongs to.
		/// </summary>
		/// <param name="request">The type of object to query.</param>
		/// <param name="start">The offset from 0 to start returning results. This allows for pagination
		/// and UI scrolling.</param>
		/// <param name="length">The maximum number of results to return.</param>
		/// <param name="userID">The ID of the User to return groups for</param>
		/// <param name="progress">Reports the current progress of the task.</param>
		[HttpPost]
		[Route("-1/groups/query-by-user/{userID:int}")]
		Task<QueryResultSlim> QueryGroupsByUserAsync(Objects.DataContracts.QueryRequest request, int start, int length,
		                                             int userID, IProgress<ProgressReport> progress);

		/// <inheritdoc cref="QueryGroupsByUserAsync(Relativity.Services.Objects.DataContracts.QueryRequest,int,int,int,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/query-by-user/{userID:int}")]
		Task<QueryResultSlim> QueryGroupsByUserAsync(Objects.DataContracts.QueryRequest request, int start, int length,
		                                             int userID, CancellationToken cancel, IProgress<ProgressReport> progress);

		/// <summary>
		/// Returns the mass actions that can be performed by this Manager
		/// </summary>
		[HttpGet]
		[Route("-1/groups/mass-ops/actions")]
		Task<List<Shared.Models.Action>> GetMassActionsAsync();


		/// <inheritdoc cref="MassAddUsersToGroupsAsync(System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/mass-ops/add-members")]
		Task<List<MassOperationResult>> MassAddUsersToGroupsAsync(List<ObjectIdentifier> users, List<ObjectIdentifier> groups);

		/// <summary>
		/// Gives a list of Users the permission to all Workspaces associated with the selected Groups.
		/// </summary>
		/// <param name="users">The list of User objects to assign into Groups</param>
		/// <param name="groups">The list of Group objects to assign to Users</param>
		/// <param name="progress">Reports the progress of the operation</param>
		[HttpPost]
		[Route("-1/groups/mass-ops/add-members")]
		Task<List<MassOperationResult>> MassAddUsersToGroupsAsync(List<ObjectIdentifier> users,
		                                                          List<ObjectIdentifier> groups,
		                                                          IProgress<ProgressReport> progress);


		/// <inheritdoc cref="MassAddUsersToGroupsAsync(System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/mass-ops/add-members")]
		Task<List<MassOperationResult>> MassAddUsersToGroupsAsync(List<ObjectIdentifier> users,
		                                                          List<ObjectIdentifier> groups, CancellationToken cancel,
		                                                          IProgress<ProgressReport> progress);


		/// <inheritdoc cref="MassRemoveUsersFromGroupsAsync(System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/mass-ops/remove-members")]
		Task<List<MassOperationResult>> MassRemoveUsersFromGroupsAsync(List<ObjectIdentifier> users, List<ObjectIdentifier> groups);

		/// <summary>
		/// Removes the users that are attached to the selected Groups
		/// </summary>
		/// <param name="users">The list of User objects to remove from Groups</param>
		/// <param name="groups">The list of Group objects to remove from Users</param>
		/// <param name="progress">Reports the progress of the operation</param>
		[HttpPost]
		[Route("-1/groups/mass-ops/remove-members")]
		Task<List<MassOperationResult>> MassRemoveUsersFromGroupsAsync(List<ObjectIdentifier> users,
		                                                               List<ObjectIdentifier> groups,
		                                                               IProgress<ProgressReport> progress);

		/// <inheritdoc cref="MassRemoveUsersFromGroupsAsync(System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.Collections.Generic.List{Relativity.Services.Interfaces.Shared.Models.ObjectIdentifier},System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/mass-ops/remove-members")]
		Task<List<MassOperationResult>> MassRemoveUsersFromGroupsAsync(List<ObjectIdentifier> users,
		                                                               List<ObjectIdentifier> groups,
		                                                               CancellationToken cancel,
		                                                               IProgress<ProgressReport> progress);

		/// <summary>
		/// Queries to get all of the clients that are eligible for user groups.
		/// </summary>
		/// <param name="request">The type of object to query.</param>
		/// <param name="start">The offset from 0 to start returning results. This allows for pagination
		/// and UI scrolling.</param>
		/// <param name="length">The maximum number of results to return.</param>
		[HttpPost]
		[Route("-1/groups/query-eligible-clients")]
		Task<QueryResultSlim> QueryEligibleClients(Objects.DataContracts.QueryRequest request, int start, int length);

		/// <inheritdoc cref="QueryEligibleClients(Relativity.Services.Objects.DataContracts.QueryRequest,int,int,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/query-eligible-clients")]
		Task<QueryResultSlim> QueryEligibleClients(Objects.DataContracts.QueryRequest request, int start, int length,
		                                           IProgress<ProgressReport> progress);

		/// <inheritdoc cref="QueryEligibleClients(Relativity.Services.Objects.DataContracts.QueryRequest,int,int,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/query-eligible-clients")]
		Task<QueryResultSlim> QueryEligibleClients(Objects.DataContracts.QueryRequest request, int start, int length,
		                                           CancellationToken cancel,
		                                           IProgress<ProgressReport> progress);

		/// <summary>
		/// Gets all of the users that are eligible for the group, e.g.  the users which are not currently in the group.
		/// </summary>
		/// <param name="request">The type of object to query.</param>
		/// <param name="start">The offset from 0 to start returning results. This allows for pagination
		/// and UI scrolling.</param>
		/// <param name="length">The maximum number of results to return.</param>
		/// <param name="groupID">The ID of the group</param>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/query-eligible-users-to-add")]
		Task<QueryResultSlim> QueryEligibleUsersToAdd(Objects.DataContracts.QueryRequest request, int start, int length, int groupID);

		/// <inheritdoc cref="QueryEligibleUsersToAdd(Relativity.Services.Objects.DataContracts.QueryRequest,int,int,int,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/query-eligible-users-to-add")]
		Task<QueryResultSlim> QueryEligibleUsersToAdd(Objects.DataContracts.QueryRequest request, int start, int length,
		                                              int groupID, IProgress<ProgressReport> progress);

		/// <inheritdoc cref="QueryEligibleUsersToAdd(Relativity.Services.Objects.DataContracts.QueryRequest,int,int,int,System.IProgress{Relativity.Services.DataContracts.DTOs.ProgressReport})"/>
		[HttpPost]
		[Route("-1/groups/{groupID:int}/query-eligible-users-to-add")]
		Task<QueryResultSlim> QueryEligibleUsersToAdd(Objects.DataContracts.QueryRequest request, int start, int length,
		                                              int groupID, CancellationToken cancel,
		                                              IProgress<ProgressReport> progress);

		/// <summary>
		/// Gets the groups that are eligible for the provided users.  It will only return groups to which all users do not belong.
		/// </summary>
		/// <param name="request">The type of object to query.</param>
		/// <param name="start">The offset from 0 to start returning results. This allows for pagination
		/// and UI scrolling.</param>
		/// <param name="length">The maximum number of results to return.</param>
		/// <param name="users">The users</param>
		[HttpPost]
		[Route("-1/groups/query-eligible-groups-to-add-users-to")]
		Task<QueryResultSlim> QueryEligibleGroupsToAddUsersToAsync(Objects.DataContracts.QueryRequest request, int start,
		                                                           int length, ICollection<ObjectIdentifier> users);

		/// <summary>
		/// Gets the groups that are eligible for the provided users.  It will only return groups to which all users do not belong.
		/// </summary>
		/// <param name="request">The type of object to query.</param>
		/// <param name="start">The offset from 0 to start returning results. This allows for pagination
		/// and UI scrolling.</param>
		/// <param name="length">The maximum number of results to return.</param>
		/// <param name="users">The users</param>
		/// <param name="progress">Records progress of the asynchronous operation</param>
		[HttpPost]
		[Route("-1/groups/query-eligible-groups-to-add-users-to")]
		Task<QueryResultSlim> QueryEligibleGroupsToAddUsersToAsync(Objects.DataContracts.QueryRequest request, int start,
		                                                           int length, ICollection<ObjectIdentifier> users,
		                                                           IProgress<ProgressReport> progress);

		/// <summary>
		/// Gets the groups that are eligible for the provided users.  It will only return groups to which all users do not belong.
		/// </summary>
		/// <param name="request">The type of object to query.</param>
		/// <param name="start">The offset from 0 to start returning results. This allows for pagination
		/// and UI scrolling.</param>
		/// <param name="length">The maximum number of results to return.</param>
		/// <param name="users">The users</param>
		/// <param name="cancel">A token which can be canceled to stop execution</param>
		/// <param name="progress">Records progress of the asynchronous operation</param>
		[HttpPost]
		[Route("-1/groups/query-eligible-groups-to-add-users-to")]
		Task<QueryResultSlim> QueryEligibleGroupsToAddUsersToAsync(Objects.DataContracts.QueryRequest request, int start,
		                                                           int length, ICollection<ObjectIdentifier> users,
		                                                           CancellationToken cancel,
		                                                           IProgress<ProgressReport> progress);
	}
}
