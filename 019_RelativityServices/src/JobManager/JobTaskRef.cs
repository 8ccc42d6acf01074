namespace Relativity.Services.JobManager
{
	/// <summary>
	/// The job task ref.
	/// </summary>
	public class JobTaskRef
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
