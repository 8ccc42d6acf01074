namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents a result object of cancelling a mass application install.
	/// </summary>
	public class CancelApplicationInstallResult
	{
		/// <summary>
		/// Gets or sets a value indicating whether the operation failed.
		/// </summary>
		public bool IsSuccessful { get; set; }

		/// <summary>
		/// Gets or sets the related workspace identifier.
		/// </summary>
		public ObjectIdentifier WorkspaceIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the application install identifier.
		/// </summary>
		public int ApplicationInstallID { get; set; }

		/// <summary>
		/// Gets or sets relevant messages.
		/// </summary>
		public string Message { get; set; }
	}
}
