/*
 * Supplies the HTTP client's path limits, which the path-length validator built by
 * HttpPathValidationFactory checks transfer paths against.
 */
namespace Relativity.Transfer.Http
{
	using Relativity.Transfer.Http.Resources;

	/// <summary>
	/// Represents the HTTP client limits.
	/// </summary>
	internal class HttpClientLimits : ClientLimits
	{
		private const int HttpMaxSupportedPathLength = 222;
		private const int HttpTransferFileNameLength = 36;
		private const int AddedFilePathBackslash = 1;

		public HttpClientLimits()
			: base()
		{
			// 222 + 1 + 36 gives a maximum supported path length of 259 characters.
			var maxPath = HttpMaxSupportedPathLength + AddedFilePathBackslash + HttpTransferFileNameLength;

			this.MaxSupportedPathLength = maxPath;

			this.TransferFileNameLength = HttpTransferFileNameLength;
		}
	}
}
