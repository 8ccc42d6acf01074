namespace Relativity.Services.Interfaces.Field.Models
{
	/// <summary>
	/// Pane icon related information for a Field
	/// </summary>
	public class PaneIcon
	{
		/// <summary>
		/// Gets or sets the pane file name
		/// </summary>
		public string FileName { get; set; }

		/// <summary>
		/// Gets or sets the pane image base64 encoded string
		/// </summary>
		public string ImageBase64 { get; set; }
	}
}
