namespace Relativity.Services.JobManager
{
	/// <summary>
	/// The job task.
	/// </summary>
	public class JobTask : JobTaskSummary
	{
		/// <summary>
		/// Gets or sets the retry URL.
		/// </summary>
		/// <value>
		/// The retry URL.
		/// </value>
		public string RetryURL { get; set; }

		/// <summary>
		/// Gets or sets the dismiss URL.
		/// </summary>
		/// <value>
		/// The dismiss URL.
		/// </value>
		public string DismissURL { get; set; }

		/// <summary>
		/// Gets or sets the last error.
		/// </summary>
		/// <value>
		/// The last error.
		/// </value>
		public string LastError { get; set; }

		/// <summary>
		/// Gets or sets the last error stack trace.
		/// </summary>
		/// <value>
		/// The last error stack trace.
		/// </value>
		public string LastErrorStackTrace { get; set; }
	}
}
