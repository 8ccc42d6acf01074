namespace Relativity.Services.Interfaces.Agent
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;
	using Relativity.Kepler.Services;
	using Relativity.Services;
	using Relativity.Services.Interfaces.Agent.Models;

	/// <summary>
	/// Describes the interface of the agent manager service. The agent manager
	/// enables you to administer the agents in a given workspace. This includes
	/// querying the setting, events, and available agents.
	/// </summary>
	[WebService("Agent Manager")]
	[RoutePrefix("workspace/{workspaceID:int}/agents")]
	[ServiceAudience(Audience.Public)]
	public interface IAgentManager : IDisposable
	{
		/// <summary>
		/// Creates an agent and its events based on the given fields and settings received in
		/// the agent request. The workspace ID is used to identify the workspace, but the
		/// resulting agent will operate across all workspaces.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentRequest">An object containing all the fields and settings to populate
		/// the new agent with.</param>
		/// <returns>A <see cref="Task{Int32}"/> representing the async operation where the resulting
		/// value is the artifact ID of the newly created agent.</returns>
		[HttpPost, Route("")]
		Task<int> CreateAsync(int workspaceID, AgentRequest agentRequest);

		/// <summary>
		/// Creates agents and their events based on the given fields and settings received in
		/// the agent request. The workspace ID is used to identify the workspace, but the
		/// resulting agent will operate across all workspaces. Generates a number of agents
		/// based on the count param.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentRequest">An object containing all the fields and settings to populate
		/// the new agent with.</param>
		/// <param name="count">The number of agents to create.</param>
		/// <returns>A <see cref="Task{List{Int32}}"/> representing the async operation where the resulting
		/// value is a list of artifact IDs of the newly created agents.</returns>
		[HttpPost, Route("")]
		Task<List<int>> CreateAsync(int workspaceID, AgentRequest agentRequest, int count);

		/// <summary>
		/// Returns an agent and its settings with limited metadata.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentID">The ID of the agent to retrieve.</param>
		/// <returns>A <see cref="Task{AgentResponse}"/> representing the async operation where the resulting
		/// value is an AgentReponse with retrieved agent and settings.</returns>
		[HttpGet, Route("{agentID:int}")]
		Task<AgentResponse> ReadAsync(int workspaceID, int agentID);

		/// <summary>
		/// Returns an agent and its settings.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentID">The ID of the agent to retrieve.</param>
		/// <param name="includeMetadata">Bool flag indicating if metadata should be included on the object.</param>
		/// <param name="includeActions">Bool flag indicating if actions should be included on the object.</param>
		/// <returns>A <see cref="Task{AgentResponse}"/> representing the async operation where the resulting
		/// value is an AgentReponse with retrieved agent and settings.</returns>
		[HttpGet, Route("{agentID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<AgentResponse> ReadAsync(int workspaceID, int agentID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing agent's and its events based on the given fields and settings received in
		/// the agent request. The method does not check if the agent object has been modified by others since
		/// it was last read.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentID">The ID of the agent.</param>
		/// <param name="agentRequest">An object containing all the new fields and settings to update
		/// the agent with.</param>
		/// <returns>A <see cref="Task"/> representing the async operation.</returns>
		[HttpPut, Route("{agentID:int}")]
		Task UpdateAsync(int workspaceID, int agentID, AgentRequest agentRequest);

		/// <summary>
		/// Updates an existing agent's and its events based on the given fields and settings received in
		/// the agent request. The method check if the agent object has been modified by others since
		/// it was last read and reject save in such case.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentID">The ID of the agent.</param>
		/// <param name="agentRequest">An object containing all the new fields and settings to update
		/// the agent with.</param>
		/// <param name="lastModifiedOn">Date and time of the last read of the object by the service.</param>
		/// <returns>A <see cref="Task"/> representing the async operation.</returns>
		[HttpPut, Route("{agentID:int}")]
		Task UpdateAsync(int workspaceID, int agentID, AgentRequest agentRequest, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes an agent and its corresponding event logs.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentID">The ID of the agent to be deleted.</param>
		/// <returns>A <see cref="Task"/> representing the async operation.</returns>
		[HttpDelete, Route("{agentID:int}")]
		Task DeleteAsync(int workspaceID, int agentID);

		/// <summary>
		/// Deletes an agent and its corresponding event logs.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentID">The ID of the agent to be deleted.</param>
		/// <param name="force">
		/// Flag indicating a force mode for aggregating delete errors. When set to
		/// true, delete errors within a single workspace are aggregated and reported.</param>
		/// <returns>A <see cref="Task"/> representing the async operation.</returns>
		[HttpDelete, Route("{agentID:int}")]		
		Task DeleteAsync(int workspaceID, int agentID, bool force);

		/// <summary>
		/// Validates if an agent instance creation violates any instance limit that may be set for
		/// an agent type.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentRequest">An object containing all the fields and settings to populate
		/// the new agent with.</param>
		/// <param name="count">The number of agents to be created.</param>
		/// <returns>A <see cref="Task{List{AgentInstanceLimitResult}}"/> representing the async operation
		/// where the resulting value is a list of objects containing limit violation data.</returns>
		[HttpPost, Route("validateinstancelimits")]
		Task<List<AgentInstanceLimitResult>> ValidateCreateInstanceLimitAsync(int workspaceID, AgentRequest agentRequest, int count);

		/// <summary>
		/// Validates if an agent instance updates violates any instance limit that may be set for
		/// an agent type.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentID">The ID of the agent to be updated.</param>
		/// <param name="agentRequest">An object containing all the fields and settings to populate
		/// the new agent with.</param>
		/// <returns>A <see cref="Task{List{AgentInstanceLimitResult}}"/> representing the async operation
		/// where the resulting value is a list of objects containing limit violation data.</returns>
		[HttpPost, Route("{agentID:int}/validateinstancelimits")]
		Task<List<AgentInstanceLimitResult>> ValidateUpdateInstanceLimitAsync(int workspaceID, int agentID, AgentRequest agentRequest);

		/// <summary>
		/// Validates if an agent instance deletion violates any instance limit that may be set for
		/// an agent type.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentID">The ID of the agent to be deleted.</param>
		/// <returns>A <see cref="Task{List{AgentInstanceLimitResult}}"/> representing the async operation
		/// where the resulting value is a list of objects containing limit violation data.</returns>
		[HttpDelete, Route("{agentID:int}/validateinstancelimits")]
		Task<List<AgentInstanceLimitResult>> ValidateDeleteInstanceLimitAsync(int workspaceID, int agentID);

		/// <summary>
		/// Retrieves a list of server ID and server name pairs indicating which agent servers the
		/// current application has access to.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <returns>A <see cref="Task{List{AgentServer}}"/> representing the async operation where the
		/// resulting object is a list of servers.</returns>
		[HttpGet, Route("~/workspace/{workspaceID:int}/agentservers")]
		Task<List<AgentServerResponse>> GetAgentServersAsync(int workspaceID);

		/// <summary>
		/// Retrieves a list of server ID and server name pairs indicating which agent servers are
		/// available for a given workspace. This information may dependent on the agent's status,
		/// resource pool, and last heartbeat time, as well as the workspace's configuration.
		/// </summary>
		/// <param name="workspaceID">The ID of the worspace.</param>
		/// <param name="agentTypeID">The ID of the agent type.</param>
		/// <returns>
		/// A <see cref="Task{List{AgentServerResponse}}"/> representing the async operation
		/// where the resulting value is a list of agent servers that are available for the passed in
		/// agent GUID.
		/// </returns>
		[HttpGet, Route("~/workspace/{workspaceID:int}/agenttypes/{agentTypeID:int}/availableagentservers")]
		Task<List<AgentServerResponse>> GetAvailableAgentServersAsync(int workspaceID, int agentTypeID);

		/// <summary>
		/// Retrieves a list of server ID and server name pairs indicating which agent servers are available 
		/// for a given workspace and agent. This information may depend on the agent status (active or inactive), 
		/// resource pool, and last heartbeat time as well as the configuration for the relevant agent type and workspace.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace.</param>
		/// <param name="agentTypeGuid">The GUID of the agent type.</param>
		/// <returns>
		/// A <see cref="Task{List{AgentServerResponse}}"/> representing the async operation
		/// where the resulting value is a list of agent servers that are available for the passed in
		/// agent GUID.
		/// </returns>
		[HttpGet, Route("~/workspace/{workspaceID:int}/agenttypes/{agentTypeGuid:guid}/availableagentservers")]
		Task<List<AgentServerResponse>> GetAvailableAgentServersAsync(int workspaceID, Guid agentTypeGuid);

		/// <summary>
		/// Retrieves a list of agents that can be created.
		/// </summary>
		/// <param name="workspaceID">The ID of the worspace.</param>
		/// <returns>A <see cref="Task{List{AgentType}}"/> representing the async operation
		/// where the resulting value is a list of agent types.</returns>
		[HttpGet, Route("~/workspace/{workspaceID:int}/agenttypes")]
		Task<List<AgentTypeResponse>> GetAgentTypesAsync(int workspaceID);
	}
}
