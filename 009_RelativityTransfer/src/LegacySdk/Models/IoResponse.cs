namespace Relativity.DataTransfer.Legacy.SDK.ImportExport.V1.Models
{
	/// <summary>
	/// The answer to a file write of the file I/O service.
	/// </summary>
	public class IoResponse
	{
		public string Filename { get; set; }

		public bool Success { get; set; }

		public string ErrorMessage { get; set; }

		public string ErrorText { get; set; }
	}
}
