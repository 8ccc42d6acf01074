namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	/// <summary>
	/// Request object to Udpate a LibraryApplication.
	/// </summary>
	public class UpdateLibraryApplicationRequest
	{
		/// <summary>
		/// Gets or sets a value indicating whether to skip the server and client version check.
		/// </summary>
		public bool IgnoreVersion { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether to create the LibraryApplication if missing.
		/// </summary>
		public bool CreateIfMissing { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether to refresh the custom page related RDOs.
		/// </summary>
		public bool RefreshCustomPages { get; set; }

		/// <summary>
		/// Gets or sets the file name includes the path, original file name, and extention (.rap).
		/// </summary>
		public string FileName { get; set; }
	}
}
