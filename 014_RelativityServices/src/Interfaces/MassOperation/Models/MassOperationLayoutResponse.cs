namespace Relativity.Services.Interfaces.MassOperation.Models
{
	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// The mass operation layout response.
	/// </summary>
	public class MassOperationLayoutResponse : DisplayableObjectIdentifier
    {
		/// <summary>
		/// Gets or sets the object type name that this layout is based on.
		/// </summary>
		public string ObjectTypeName
        {
            // Adds only the object type name to the inherited identifier members.
            get; set;
        }
    }
}
