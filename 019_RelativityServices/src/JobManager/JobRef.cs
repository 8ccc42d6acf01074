namespace Relativity.Services.JobManager
{
	/// <summary>
	/// The job ref.
	/// </summary>
	public class JobRef
	{
		/// <summary>
		/// Gets or sets the id.
		/// </summary>
		/// <value>
		/// The id.
		/// </value>
		public int ID { get; set; }
	}
}
