namespace Relativity.Services.StaticObject
{
	/// <summary>
	/// A wrapper around all possible fields within a production queue submitter.
	/// </summary>
	public class ProductionSetQueueSubmitter
	{
		/// <summary>
		/// The user id for the submitter.
		/// </summary>
		public int UserID { get; set; }

		/// <summary>
		/// The name of the submitter.
		/// </summary>
		public string Name { get; set; }
	}
}
