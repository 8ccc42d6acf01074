namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents a response object of canceling a library application install.
	/// </summary>
	public class CancelLibraryInstallResponse
	{
		/// <summary>
		/// Gets or sets the Application Identifier.
		/// </summary>
		public ObjectIdentifier ApplicationIdentifier { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the operation failed.
		/// </summary>
		public bool IsSuccessful { get; set; }

		/// <summary>
		/// Gets or sets the application install identifier.
		/// </summary>
		public int ApplicationInstallID { get; set; }

		/// <summary>
		/// Gets or sets relevant message on result.
		/// </summary>
		public string Message { get; set; }
	}
}
