using System;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Agent.Models
{
	/// <summary>
	/// Represents an Agent Type definition.
	/// </summary>
	public class AgentTypeResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the GUID of the object.
		/// </summary>
		public Guid AgentTypeGuid { get; set; }

		/// <summary>
		/// Gets or sets the Name of the Application that creates all Agents related to this Agent Type.
		/// </summary>
		public string ApplicationName { get; set; }

		/// <summary>
		/// Gets or sets the Company Name of the Application that creates all Agents related to this Agent Type.
		/// </summary>
		public string CompanyName { get; set; }

		/// <summary>
		/// Gets or sets the default interval of how often the Agents of this Agent Type get executed (in minutes).
		/// </summary>
		public decimal? DefaultInterval { get; set; }

		/// <summary>
		/// Gets or sets the default Logging Level of the Agents of this Agent Type.
		/// </summary>
		public int? DefaultLoggingLevel { get; set; }
	}
}
