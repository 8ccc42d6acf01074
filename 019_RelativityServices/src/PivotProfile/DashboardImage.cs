namespace Relativity.Services.PivotProfile
{
	/// <summary>
	/// Represents Dashboard image.
	/// </summary>
	public class DashboardImage : DashboardWidget
	{
		/// <summary>
		/// Gets or sets Image bytes.
		/// </summary>
		public string ImageBase64Encoded { get; set; }

		/// <summary>
		/// Gets or sets Image name.
		/// </summary>
		public string Name { get; set; }
	}
}
