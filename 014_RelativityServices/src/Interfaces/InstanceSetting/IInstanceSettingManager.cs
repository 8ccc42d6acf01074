using Relativity.Kepler.Services;
using System;
using System.Threading.Tasks;
using Relativity.Services.Interfaces.InstanceSetting.Model;

namespace Relativity.Services.Interfaces.InstanceSetting
{
	/// <summary>
	/// This is the Instance Setting Manager service, used to manage Instance Settings in Relativity.
	/// </summary>
	[WebService("Instance Settings Manager")]
	[ServiceAudience(Audience.Public)]
	[RoutePrefix("workspace/{workspaceID:int}/instancesettings")]
	public interface IInstanceSettingManager : IDisposable
	{
		/// <summary>
		/// Creates a new instance setting
		/// </summary>
		/// <param name="workspaceID">The Workspace ID of the instance setting to create in. Passing a non-singleton workspace ID will default to 
		/// using the singleton workspace for the instance.</param>
		/// <param name="instanceSetting">The Instance Setting to create</param>
		/// <returns>Instance Setting Artifact Id</returns>
		[HttpPost]
		[Route("")]
		Task<int> CreateAsync(int workspaceID, InstanceSettingRequest instanceSetting);

		/// <summary>
        ///  Reads an instance setting
		/// </summary>
		/// <param name="workspaceID">Workspace ID of the instance setting.  Passing a non-singleton workspace ID will default to 
		/// using the singleton workspace for the instance.</param>
		/// <param name="instanceSettingID">The Artifact ID of the instance setting</param>
        /// <returns>An <see cref="InstanceSettingResponse"/> representing the Instance Setting being read.</returns>
		[HttpGet]
		[Route("{instanceSettingID:int}")]
		Task<InstanceSettingResponse> ReadAsync(int workspaceID, int instanceSettingID);

		/// <inheritdoc cref="UpdateAsync(int,Relativity.Services.Interfaces.InstanceSetting.Model.InstanceSettingRequest,System.DateTime)"/>
		[HttpPut]
		[Route("")]
		Task UpdateAsync(int workspaceID, InstanceSettingRequest instanceSetting);

		/// <summary>
		/// Updates an instance setting
		/// </summary>
		/// <param name="workspaceID">Workspace ID of the Instance Setting.  Passing a non-singleton workspace ID will default to 
		/// using the singleton workspace for the instance.</param>
		/// <param name="instanceSetting">The Instance Setting to Update</param>
		/// <param name="lastModifiedOn">The last time the Instance Setting was modified, used during update to see if another save occurred in between.</param>
		[HttpPut]
		[Route("")]
		Task UpdateAsync(int workspaceID, InstanceSettingRequest instanceSetting, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes an instance setting
		/// </summary>
		/// <param name="workspaceID">Workspace ID of the instance setting.  Passing a non-singleton workspace ID will default to 
		/// using the singleton workspace for the instance.</param>
		/// <param name="instanceSettingID">The Artifact ID of the instance setting</param>
		[HttpDelete]
		[Route("{instanceSettingID:int}")]
		Task DeleteAsync(int workspaceID, int instanceSettingID);
	}
}
