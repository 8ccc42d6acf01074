/*
 * Turns exceptions from HTTP transfers into a user-facing message and a numeric code, with special
 * handling for WebException.
 */
using System;
using Relativity.Transfer.Http.Resources;
using System.Net;

namespace Relativity.Transfer.Http
{
	internal static class HttpErrorCodes
	{
		public static string GetErrorMessage(Exception e)
		{
			if (e == null)
			{
				throw new ArgumentNullException(nameof(e));
			}

			string generalMessage = e.Message;
			var webException = e as System.Net.WebException;

			if (webException == null)
			{
				// An OverflowException, such as the one FileTransferService rethrows when reading
				// a chunk, gets a dedicated buffer message; any other non-web exception keeps its
				// own message.
				if (e is OverflowException)
				{
					return HttpStrings.BufferOverflowExceptionMessage;
				}

				return generalMessage;
			}
			switch (webException.Status)
			{
				case WebExceptionStatus.ConnectFailure:
					return HttpStrings.ConnectionError;
				case WebExceptionStatus.ConnectionClosed:
					return HttpStrings.ConnectionLostError;
				case WebExceptionStatus.NameResolutionFailure:
					return HttpStrings.DnsError;
				case WebExceptionStatus.Timeout:
					return HttpStrings.ConnectionTimeoutError;
				// For protocol errors only 403 and 503 get specific messages; any other status, or
				// a response that is not an HttpWebResponse, yields the generic transfer-failed
				// message.
				case WebExceptionStatus.ProtocolError:
					{
						var httpWebResponse = webException.Response as HttpWebResponse;
						if (httpWebResponse != null)
						{
							switch (httpWebResponse.StatusCode)
							{
								case HttpStatusCode.Forbidden:
									return HttpStrings.ForbiddenError;
								case HttpStatusCode.ServiceUnavailable:
									return HttpStrings.ServiceUnavailableError;
								default:
									return HttpStrings.TransferFailedExceptionMessage;
							}
						}

						return HttpStrings.TransferFailedExceptionMessage;
					}

				default:
					return generalMessage;
			}
		}

		public static int? GetErrorCode(Exception e)
		{
			if (e == null)
			{
				throw new ArgumentNullException(nameof(e));
			}

			// Starts from HResult, so the result is never null; a WebException carrying an
			// HttpWebResponse swaps it for the HTTP status, e.g. 503 for ServiceUnavailable.
			int? hresult = e.HResult;
			var webException = e as System.Net.WebException;
			if (webException != null)
			{
				var httpResponse = webException.Response as System.Net.HttpWebResponse;
				if (httpResponse != null)
				{
					// The Web service API does not do anything with HResult;
					// however, the Status Code contains information (404, 500, 503, etc...).
					// Overwrite whatever HResult is with the Status Code if it's available.
					hresult = (int)httpResponse.StatusCode;
				}
			}
			return hresult;
		}
	}
}
