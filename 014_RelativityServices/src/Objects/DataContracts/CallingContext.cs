namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Describes the context from which a request was made.
	/// </summary>
	public class CallingContext
	{
		/// <summary>
		/// Gets or sets the layout from which the request was made.
		/// </summary>
		public LayoutRef Layout { get; set; }

		/// <summary>
		/// Gets or sets the referrer of the request.
		/// </summary>
		public string Referrer { get; set; }

		/// <summary>
		/// Gets or sets the mode of the page from which the request was made.
		/// </summary>
		public PageMode PageMode { get; set; }
	}
}
