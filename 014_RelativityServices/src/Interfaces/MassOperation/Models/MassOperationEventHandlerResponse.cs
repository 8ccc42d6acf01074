namespace Relativity.Services.Interfaces.MassOperation.Models
{
	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents event handler mass operation data.
	/// </summary>
	public class MassOperationEventHandlerResponse
    {
		/// <summary>
		/// Gets or sets the application artifact ID.
		/// </summary>
		public DisplayableObjectIdentifier Application
        {
            // A displayable identifier, so a name is available along with the ID.
            get; set;
        }

		/// <summary>
		/// Gets or sets the event handler ID.
		/// </summary>
		public int EventHandlerID
        {
            // The same ID that EventHandlerMassOperationRequest.EventHandlerID takes.
            get; set;
        }

		/// <summary>
		/// Gets or sets the assembly name.
		/// </summary>
		public string AssemblyName
        {
            get; set;
        }

		/// <summary>
		/// Gets or sets the event handler's class name.
		/// </summary>
		public string ClassName
        {
            get; set;
        }

		/// <summary>
		/// Gets or sets the event handler's company name.
		/// </summary>
		public string CompanyName
        {
            get; set;
        }

		/// <summary>
		/// Gets or sets the event handler's description.
		/// </summary>
		public string Description
        {
            get; set;
        }
    }
}
