namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;

	/// <summary>
	/// The Analytics server default values response.
	/// </summary>
	public class AnalyticsServerDefaultValuesResponse : IHaveDisplayableStatus
	{
		/// <summary>
		/// Gets or sets the status.
		/// </summary>
		/// <value>
		/// The status.
		/// </value>
		public DisplayableObjectIdentifier Status { get; set; }

		/// <summary>
		/// Gets or sets the maximum connectors.
		/// </summary>
		/// <value>
		/// The maximum connectors.
		/// </value>
		public int MaximumConnectors { get; set; }

		/// <summary>
		/// Gets or sets the maximum total connectors.
		/// </summary>
		/// <value>
		/// The maximum total connectors.
		/// </value>
		public int MaximumTotalConnectors { get; set; }
	}
}
