namespace Relativity.Services.JobManager
{
	using System;

	using Relativity.Services.User;

	/// <summary>
	/// The job summary.
	/// </summary>
	public class JobSummary : JobRef
	{
		public JobSummary()
		{
			// Status and User start as empty objects, so callers can read Status.ID or User fields
			// without a null check. StartedOn and CompletedOn stay null until set.
			this.Status = new JobStatus();
			this.User = new UserRef();
		}

		/// <summary>
		/// Gets or sets the name.
		/// </summary>
		/// <value>
		/// The name.
		/// </value>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the description.
		/// </summary>
		/// <value>
		/// The description.
		/// </value>
		public string Description { get; set; }

		/// <summary>
		/// Gets or sets the status.
		/// </summary>
		/// <value>
		/// The status.
		/// </value>
		public JobStatus Status { get; set; }
		
		/// <summary>
		/// Gets or sets the user.
		/// </summary>
		/// <value>
		/// The user.
		/// </value>
		public UserRef User { get; set; }

		/// <summary>
		/// Gets or sets the date/time the job started.
		/// </summary>
		public DateTime? StartedOn { get; set; }

		/// <summary>
		/// Gets or sets the date/time the job completed.
		/// </summary>
		public DateTime? CompletedOn { get; set; }
	}
}
