/*
 * Declares the Kepler web service contract for users and per-user settings, under the "workspace"
 * route prefix. Each method pairs an HTTP verb with a route template, so a call such as
 * ReadAsync(5) maps to GET workspace/-1/users/5. The user and settings routes fix the workspace
 * segment to -1. RetrieveAll and RetrieveUsersBy instead take a workspace ID from the URL. Because
 * the interface extends IDisposable, every implementation has a Dispose method, so callers can
 * hold a proxy in a using block.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Kepler.Services;
using Relativity.Services.DataContracts.DTOs;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.Interfaces.UserInfo.Models;

namespace Relativity.Services.Interfaces.UserInfo
{
	/// <summary>
	/// Provides CRUD operations for users and user settings.
	/// </summary>
	[WebService("UserInfo Manager")]
	[ServiceAudience(Audience.Public)]
	[RoutePrefix("workspace")]
	public interface IUserInfoManager : IDisposable
	{
		/// <summary>
		/// POST to workspace/-1/users; the template has no placeholders, so no value for this call
		/// comes from the URL.
		/// </summary>
		[HttpPost, Route("-1/users")]
		Task<UserResponse> CreateAsync(UserRequest userRequest);

		[HttpGet, Route("-1/users/{userID:int}")]
		Task<UserResponse> ReadAsync(int userID);

		/// <summary>
		/// The :bool constraints mean -1/users/5/true/false matches this overload and -1/users/5
		/// matches the shorter ReadAsync; a segment such as "yes" matches neither.
		/// </summary>
		[HttpGet, Route("-1/users/{userID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<UserResponse> ReadAsync(int userID, bool includeMetadata, bool includeActions);

		[HttpGet, Route("-1/user-settings")]
		Task<UserSettingResponse> ReadSettingsAsync();

		[HttpGet, Route("-1/user-settings/{includeMetadata:bool}/{includeActions:bool}")]
		Task<UserSettingResponse> ReadSettingsAsync(bool includeMetadata, bool includeActions);

		/// <summary>
		/// This and the next overload both map to PUT -1/users/{userID}; only userID is in the
		/// template, so lastModifiedOn is never read from the URL.
		/// </summary>
		[HttpPut, Route("-1/users/{userID:int}")]
		Task<UserResponse> UpdateAsync(int userID, UserRequest userRequest);
		[HttpPut, Route("-1/users/{userID:int}")]
		Task<UserResponse> UpdateAsync(int userID, UserRequest userRequest, DateTime lastModifiedOn);
		[HttpPut, Route("-1/user-settings")]
		Task<UserSettingResponse> UpdateSettingsAsync(UserSettingRequest userSettingRequest);
		[HttpPut, Route("-1/user-settings")]
		Task<UserSettingResponse> UpdateSettingsAsync(UserSettingRequest userSettingRequest, DateTime lastModifiedOn);
		#region Async and Progress Overload Methods 
		/// <summary>
		/// Every overload in this region keeps the verb and route of its plain form;
		/// CancellationToken and IProgress&lt;ProgressReport&gt; parameters add no route segments.
		/// </summary>
		[HttpPut, Route("-1/users/{userID:int}")]
		Task<UserResponse> UpdateAsync(int userID, UserRequest userRequest, IProgress<ProgressReport> progress);
		[HttpPut, Route("-1/users/{userID:int}")]
		Task<UserResponse> UpdateAsync(int userID, UserRequest userRequest, CancellationToken cancel);
		[HttpPut, Route("-1/users/{userID:int}")]
		Task<UserResponse> UpdateAsync(int userID, UserRequest userRequest, CancellationToken cancel, IProgress<ProgressReport> progress);
		[HttpPut, Route("-1/users/{userID:int}")]
		Task<UserResponse> UpdateAsync(int userID, UserRequest userRequest, DateTime lastModifiedOn, IProgress<ProgressReport> progress);
		[HttpPut, Route("-1/users/{userID:int}")]
		Task<UserResponse> UpdateAsync(int userID, UserRequest userRequest, DateTime lastModifiedOn, CancellationToken cancel);
		[HttpPut, Route("-1/users/{userID:int}")]
		Task<UserResponse> UpdateAsync(int userID, UserRequest userRequest, DateTime lastModifiedOn, CancellationToken cancel, IProgress<ProgressReport> progress);
		[HttpPut, Route("-1/user-settings")]
		Task<UserSettingResponse> UpdateSettingsAsync(UserSettingRequest userSettingRequest, IProgress<ProgressReport> progress);
		[HttpPut, Route("-1/user-settings")]
		Task<UserSettingResponse> UpdateSettingsAsync(UserSettingRequest userSettingRequest, CancellationToken cancel);
		[HttpPut, Route("-1/user-settings")]
		Task<UserSettingResponse> UpdateSettingsAsync(UserSettingRequest userSettingRequest, CancellationToken cancel, IProgress<ProgressReport> progress);
		[HttpPut, Route("-1/user-settings")]
		Task<UserSettingResponse> UpdateSettingsAsync(UserSettingRequest userSettingRequest, DateTime lastModifiedOn, IProgress<ProgressReport> progress);
		[HttpPut, Route("-1/user-settings")]
		Task<UserSettingResponse> UpdateSettingsAsync(UserSettingRequest userSettingRequest, DateTime lastModifiedOn, CancellationToken cancel);
		[HttpPut, Route("-1/user-settings")]
		Task<UserSettingResponse> UpdateSettingsAsync(UserSettingRequest userSettingRequest, DateTime lastModifiedOn, CancellationToken cancel, IProgress<ProgressReport> progress);
		[HttpDelete, Route("-1/users/{userID:int}")]
		Task DeleteAsync(int userID);
		[HttpDelete, Route("-1/users/{userID:int}")]
		Task DeleteAsync(int userID, IProgress<ProgressReport> progress);
		[HttpDelete, Route("-1/users/{userID:int}")]
		Task DeleteAsync(int userID, CancellationToken cancel);
		[HttpDelete, Route("-1/users/{userID:int}")]
		Task DeleteAsync(int userID, CancellationToken cancel, IProgress<ProgressReport> progress);
		/// <summary>
		/// The :int constraint on the other user routes keeps "availableTypes" from being read as a
		/// userID, so GET -1/users/availableTypes reaches only this method.
		/// </summary>
		[HttpGet, Route("-1/users/availableTypes")]
		Task<List<DisplayableObjectIdentifier>> GetAvailableTypesAsync();
		#endregion
		/// <summary>
		/// Unlike the routes above, the workspace ID comes from the URL, e.g. GET
		/// workspace/42/users/retrieveall passes 42.
		/// </summary>
		[HttpGet, Route("{workspaceID:int}/users/retrieveall")]
		Task<List<UserInfo.Models.UserInfo>> RetrieveAll(int workspaceID);
		
		/// <summary>
		/// Only workspaceID appears in the template; the query, start and length are not URL
		/// segments.
		/// </summary>
		[HttpPost, Route("{workspaceID:int}/users/retrieveusersby")]
		Task<UserInfoQueryResultSet> RetrieveUsersBy(int workspaceID, Objects.DataContracts.QueryRequest query, int start, int length);
	}
}
