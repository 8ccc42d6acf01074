using System;
using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Agent.Models
{
	/// <summary>
	/// Represents an Agent in the DortaZo system.
	/// </summary>
	public class AgentResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the Agent type the Agent is based upon. Shows as Agent Type on the UI.
		/// 
		/// [readonly]
		/// </summary>
		public Securable<DisplayableObjectIdentifier> AgentType { get; set; }

		/// <summary>
		/// Gets or sets the Server the Agent will run on.
		/// 
		/// [readonly]
		/// </summary>
		public Securable<DisplayableObjectIdentifier> AgentServer { get; set; }

		/// <summary>
		/// Gets or sets a value indicated if the Agent is enabled or not.
		/// 
		/// [readonly]
		/// </summary>
		public bool Enabled { get; set; }

		/// <summary>
		/// Gets or sets the time interval the Agent will wait between executions.
		/// Must be greater than 0.
		/// 
		/// [readonly]
		/// </summary>
		public decimal Interval { get; set; }

		/// <summary>
		/// Gets or sets the date and time the Agent last executed.
		/// 
		/// [readonly]
		/// </summary>
		public DateTime? LastUpdate { get; set; }

		/// <summary>
		/// Gets or sets the Logging Level of the Agent.
		/// 
		/// [readonly]
		/// </summary>
		public int LoggingLevel { get; set; }

		/// <summary>
		/// Gets or sets the most recent message the Agents logged.
		/// 
		/// [readonly]
		/// </summary>
		public string Message { get; set; }

		/// <summary>
		/// Gets or sets detailed information based upon what the message is.
		/// 
		/// [readonly]
		/// </summary>
		public string DetailMessage { get; set; }

		/// <summary>
		/// This attribute sits above the XML doc comment, which may keep the documentation from
		/// attaching to MessageTime. The property is still serialized and populated like the
		/// others.
		/// </summary>
		[Obsolete("Will be removed after 9.5.333.255")]
		/// <summary>
		/// Gets or sets the date and time the most recent Agent message was logged.
		/// 
		/// [readonly]
		/// </summary>
		public DateTime? MessageTime { get; set; }

		/// <summary>
		/// Gets or sets the event level associated with a given message
		/// </summary>
		public AgentEventLevel EventLevel { get; set; }

		/// <summary>
		/// Gets the date and time the ORM object was created on
		/// </summary>
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Gets the user that create the ORM object
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Gets the user that last modified the ORM object
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		/// <summary>
		/// Gets the date and time the ORM object was last modified on
		/// </summary>
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Gets the keywords contained in the ORM object
		/// useful in performing classification on the object
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Gets the notes string associated with this data Type
		/// </summary>
		public string Notes { get; set; }

		/// <summary>
		/// Gets the meta details associated with this instance
		/// </summary>
		public Meta Meta { get; set; }

		/// <summary>
		/// Gets the actions associated with this instance
		/// </summary>
		public List<Shared.Models.Action> Actions { get; set; } = new List<Shared.Models.Action>();
	}
}
