namespace Relativity.Services.Interfaces.Field.Models
{
	/// <summary>
	/// Contains all relevant Field Source information for a Field
	/// </summary>
	public class FieldSource
	{
		/// <summary>
		/// Gets or sets the source name
		/// </summary>
		public string SourceName { get; set; }

		/// <summary>
		/// Gets or sets the friendly name of the source name
		/// </summary>
		public string FriendlyName { get; set; }
	}
}
