using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Agent.Models
{
	/// <summary>
	/// Represents an Instance Limit associated with an Agent on the server.
	/// </summary>
	public class AgentInstanceLimitResult
	{
		/// <summary>
		/// Gets or sets Instance Limit information
		/// </summary>
		public AgentInstanceLimit Limit { get; set; }

		/// <summary>
		/// The resource pool that the Instance Limit will draw from.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> ResourcePool { get; set; }

		/// <summary>
		/// The agent server that will host the associated Agent.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> AgentServer { get; set; }
	}
}
