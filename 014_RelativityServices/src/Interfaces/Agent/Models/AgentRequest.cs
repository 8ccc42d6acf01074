using System;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Agent.Models
{
	/// <summary>
	/// Represents an Agent in the DortaZo system.
	/// </summary>
	public class AgentRequest
	{
		/// <summary>
		/// Gets or sets the Agent type the Agent is based upon. Shows as Agent Type on the UI.
		/// 
		/// [readwrite once]
		/// </summary>
		public Securable<ObjectIdentifier> AgentType { get; set; }

		/// <summary>
		/// Gets or sets the Server the Agent will run on.
		/// 
		/// [required]
		/// [readwrite once]
		/// </summary>
		public Securable<ObjectIdentifier> AgentServer { get; set; }

		/// <summary>
		/// Gets or sets a value indicated if the Agent is enabled or not.
		/// 
		/// [required]
		/// [readwrite]
		/// </summary>
		public bool Enabled { get; set; }

		/// <summary>
		/// Gets or sets the time interval the Agent will wait between executions.
		/// Must be greater than 0.
		/// 
		/// [required]
		/// [readwrite]
		/// </summary>
		public decimal Interval { get; set; }

		/// <summary>
		/// Gets or sets the Logging Level of the Agent.
		/// 
		/// [required]
		/// [readwrite]
		/// 
		/// </summary>
		public int LoggingLevel { get; set; }

		/// <summary>
		/// Gets or sets the keywords associated with the Agent in the system. [optional]
		/// [readwrite]
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets the notes associated with the Agent in the system. [optional]
		/// [readwrite]
		/// </summary>
		public string Notes { get; set; }

		/// <summary>
		/// Initializes a new empty agent request.
		/// </summary>
		public AgentRequest()
		{
		}

		/// <summary>
		/// Converts an agent response to an agent request.
		/// </summary>
		/// <param name="agentResponse">The AgentResponse to convert from.</param>
		public AgentRequest(AgentResponse agentResponse)
		{
			// Agent Type
			this.AgentType = new Securable<ObjectIdentifier>
			{
				Secured = agentResponse.AgentType.Secured,
			};

			// When the agent type is secured, the caller may not read its value, so only the
			// Secured flag is copied and Value stays unset. Reading Value.ArtifactID in that case
			// could throw.
			if (!agentResponse.AgentType.Secured)
			{
				// Only the ArtifactID is carried over; the display name from the response is
				// dropped because a request needs just the identifier.
				this.AgentType.Value = new ObjectIdentifier()
				{
					ArtifactID = agentResponse.AgentType.Value.ArtifactID
				};
			}

			// Agent Server
			this.AgentServer = new Securable<ObjectIdentifier>
			{
				Secured = agentResponse.AgentServer.Secured,
			};

			// Same rule as the agent type: a secured server copies only the flag and leaves Value
			// unset.
			if (!agentResponse.AgentServer.Secured)
			{
				this.AgentServer.Value = new ObjectIdentifier()
				{
					ArtifactID = agentResponse.AgentServer.Value.ArtifactID
				};
			}

			// Other properties
			this.Enabled = agentResponse.Enabled;
			// Interval is copied without checking it; the rule that it must be greater than 0 is
			// not enforced here.
			this.Interval = agentResponse.Interval;
			this.LoggingLevel = agentResponse.LoggingLevel;
			this.Keywords = agentResponse.Keywords;
			this.Notes = agentResponse.Notes;
		}
	}
}
