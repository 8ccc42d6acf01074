namespace Relativity.Services.JobManager
{
	/// <summary>
	/// The job progress.
	/// </summary>
	public class JobProgress
	{
		/// <summary>
		/// Gets or sets the in progress tasks.
		/// </summary>
		/// <value>
		/// The in progress tasks.
		/// </value>
		public int InProgressTasks { get; set; }

		/// <summary>
		/// Gets or sets the error tasks.
		/// </summary>
		/// <value>
		/// The error tasks.
		/// </value>
		public int ErrorTasks { get; set; }

		/// <summary>
		/// Gets or sets the completed tasks.
		/// </summary>
		/// <value>
		/// The completed tasks.
		/// </value>
		public int CompletedTasks { get; set; }
	}
}
