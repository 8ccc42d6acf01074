using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.EventHandler.Models
{
	/// <summary>
	/// Event Handler Response for an Event Handler.
	/// </summary>
	public class EventHandlerResponse
	{
		/// <summary>
		/// Gets or sets ID for an Event Handler.
		/// </summary>
		public int ID { get; set; }

		/// <summary>
		/// Gets or sets ArtifactID for an Event Handler.
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets Execution type
		/// </summary>
		public EventHandlerExecution Execution { get; set; }

		/// <summary>
		/// Gets or sets Relativity Application Artifact information
		/// </summary>
		public DisplayableObjectIdentifier Application { get; set; }

		/// <summary>
		/// Gets or sets AssemblyName for dll
		/// </summary>
		public string AssemblyName { get; set; }

		/// <summary>
		/// Gets or sets ClassName 
		/// </summary>
		public string ClassName { get; set; }

		/// <summary>
		/// Gets or sets CompanyName for an Event Handler.
		/// </summary>
		public string CompanyName { get; set; }

		/// <summary>
		/// Gets or sets Description for an Event handler.
		/// </summary>
		public string Description { get; set; }
	}
}
