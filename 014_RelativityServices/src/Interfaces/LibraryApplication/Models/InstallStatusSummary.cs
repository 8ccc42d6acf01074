namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	/// <summary>
	/// Represents statistics about the application's installs.
	/// </summary>
	public class InstallStatusSummary
	{
		/// <summary>
		/// Gets or sets the number of installs that did not have a status code.
		/// </summary>
		public int Other { get; set; }

		/// <summary>
		/// Gets or sets the number of installs with the pending status code.
		/// </summary>
		public int Pending { get; set; }

		/// <summary>
		/// Gets or sets the number of installs with the in-progress status code.
		/// </summary>
		public int InProgress { get; set; }

		/// <summary>
		/// Gets or sets the number of installs with the failed status code.
		/// </summary>
		public int Failed { get; set; }

		/// <summary>
		/// Gets or sets the number of installs with the completed status code.
		/// </summary>
		public int Completed { get; set; }

		/// <summary>
		/// Gets or sets the number of installs with the canceled status code.
		/// </summary>
		public int Canceled { get; set; }

		/// <summary>
		/// Gets or sets the number of installs with any status code that makes the install suspect.
		/// </summary>
		public int TotalActiveInstalls { get; set; }

		/// <summary>
		/// Gets or sets the total number of installs for the application.
		/// </summary>
		public int Total { get; set; }
	}
}
