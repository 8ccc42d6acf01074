/*
 * Sends JSON requests to the server and turns every failure into a TransferException with a fatal
 * flag. Each public request method gives SendAsync a factory that builds its HttpRequestMessage.
 * SendAsync creates one HttpClient for the call and runs the attempts through a Polly
 * wait-and-retry policy. The typed methods then deserialize the returned body. The retry filters
 * and the catch blocks read the same global settings lists, so a failure that stops the retries
 * also comes out with Fatal set.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Globalization;
	using System.Net;
	using System.Net.Http;
	using System.Net.Http.Headers;
	using System.Text;
	using System.Threading;
	using System.Threading.Tasks;

	using Polly;

	using Relativity.Transfer.Resources;

	/// <summary>
	/// Sends REST requests to the Relativity server over <see cref="HttpClient"/>. A request that fails with a
	/// transient error (no response, a timeout, or a status code outside
	/// <see cref="IGlobalSettings.FatalHttpStatusCodes"/>) is retried up to the maximum retry attempts with the
	/// caller's wait schedule; a fatal status code, or a web exception status in
	/// <see cref="IGlobalSettings.FatalWebExceptionStatusCodes"/>, fails at once.
	/// </summary>
	internal class RestClient : IRestClient
	{
		private readonly HttpConnectionInfo connectionInfo;

		private readonly ITransferLog log;

		/// <summary>
		/// A value of zero or less means the client default timeout is used (see CreateHttpClient).
		/// </summary>
		private readonly double timeoutSeconds;

		/// <summary>
		/// This counts retries after the first attempt, so a value of 3 allows up to 4 sends.
		/// </summary>
		private readonly int maxRetryAttempts;

		/// <summary>
		/// Null connection info or a null log is rejected here; the timeout and the retry count are
		/// not checked.
		/// </summary>
		public RestClient(HttpConnectionInfo connectionInfo, ITransferLog log, double timeoutSeconds, int maxRetryAttempts)
		{
			this.connectionInfo = connectionInfo ?? throw new ArgumentNullException(nameof(connectionInfo));
			this.log = log ?? throw new ArgumentNullException(nameof(log));
			this.timeoutSeconds = timeoutSeconds;
			this.maxRetryAttempts = maxRetryAttempts;
		}

		public async Task<T> RequestDeleteAsync<T>(
			string endpoint,
			Func<int, TimeSpan> sleepDurationProvider,
			Action<Exception, TimeSpan, Context> onRetry,
			Func<HttpStatusCode, string> onEndpointErrorTitle,
			Func<HttpStatusCode, string> onEndpointErrorMessage,
			CancellationToken token)
			where T : class, new()
		{
			string json = await this.SendAsync(() => new HttpRequestMessage(HttpMethod.Delete, endpoint), sleepDurationProvider, onRetry, onEndpointErrorTitle, onEndpointErrorMessage, token).ConfigureAwait(false);
			return DeserializeResponse<T>(json);
		}

		public async Task<T> RequestGetAsync<T>(
			string endpoint,
			Func<int, TimeSpan> sleepDurationProvider,
			Action<Exception, TimeSpan, Context> onRetry,
			Func<HttpStatusCode, string> onEndpointErrorTitle,
			Func<HttpStatusCode, string> onEndpointErrorMessage,
			CancellationToken token)
			where T : class, new()
		{
			string json = await this.SendAsync(() => new HttpRequestMessage(HttpMethod.Get, endpoint), sleepDurationProvider, onRetry, onEndpointErrorTitle, onEndpointErrorMessage, token).ConfigureAwait(false);
			return DeserializeResponse<T>(json);
		}

		public async Task<T> RequestPostAsync<T>(
			string endpoint,
			string content,
			Func<int, TimeSpan> sleepDurationProvider,
			Action<Exception, TimeSpan, Context> onRetry,
			Func<HttpStatusCode, string> onEndpointErrorTitle,
			Func<HttpStatusCode, string> onEndpointErrorMessage,
			CancellationToken token)
			where T : class, new()
		{
			string json = await this.RequestJsonPostAsync(endpoint, content, sleepDurationProvider, onRetry, onEndpointErrorTitle, onEndpointErrorMessage, token).ConfigureAwait(false);
			return DeserializeResponse<T>(json);
		}

		/// <summary>
		/// A null content is sent as an empty body. The raw response text is returned without being
		/// deserialized.
		/// </summary>
		public Task<string> RequestJsonPostAsync(
			string endpoint,
			string content,
			Func<int, TimeSpan> sleepDurationProvider,
			Action<Exception, TimeSpan, Context> onRetry,
			Func<HttpStatusCode, string> onEndpointErrorTitle,
			Func<HttpStatusCode, string> onEndpointErrorMessage,
			CancellationToken token)
		{
			return this.SendAsync(
				() => new HttpRequestMessage(HttpMethod.Post, endpoint) { Content = new StringContent(content ?? string.Empty, Encoding.UTF8, "application/json") },
				sleepDurationProvider,
				onRetry,
				onEndpointErrorTitle,
				onEndpointErrorMessage,
				token);
		}

		private static T DeserializeResponse<T>(string json)
			where T : class, new()
		{
			// An empty body maps onto a new T, so callers never see null for a successful call.
			return SerializationHelper.DeserializeFromJson<T>(json) ?? new T();
		}

		/// <summary>
		/// A factory is passed in, not a request, because an HttpRequestMessage cannot be sent
		/// twice. Each attempt builds a new one.
		/// </summary>
		private async Task<string> SendAsync(
			Func<HttpRequestMessage> createRequest,
			Func<int, TimeSpan> sleepDurationProvider,
			Action<Exception, TimeSpan, Context> onRetry,
			Func<HttpStatusCode, string> onEndpointErrorTitle,
			Func<HttpStatusCode, string> onEndpointErrorMessage,
			CancellationToken token)
		{
			// All attempts of this call share one client. Disposing it also disposes its handler,
			// because the client was created with disposeHandler set to true.
			using (HttpClient client = this.CreateHttpClient())
			{
				try
				{
					// A failure is retried when it is a non-fatal network error, a cancellation
					// the caller did not ask for (the client timeout), or a non-fatal status-code
					// TransferException. Any other failure leaves at once. A status-code
					// TransferException is not caught below, so it comes out as it was thrown.
					return await Policy
						.Handle<HttpRequestException>(exception => !IsFatal(exception))
						.Or<TaskCanceledException>(exception => !token.IsCancellationRequested)
						.Or<TransferException>(exception => !exception.Fatal)
						.WaitAndRetryAsync(this.maxRetryAttempts, sleepDurationProvider, onRetry)
						.ExecuteAsync(
							async ct =>
								{
									using (HttpRequestMessage request = createRequest())
									using (HttpResponseMessage response = await client.SendAsync(request, ct).ConfigureAwait(false))
									{
										// The body is read even when the call fails, so the
										// status-code exception can log it.
										string body = response.Content == null ? null : await response.Content.ReadAsStringAsync().ConfigureAwait(false);
										if (response.IsSuccessStatusCode)
										{
											return body;
										}

										throw this.CreateStatusCodeException(response.StatusCode, request.RequestUri, body, onEndpointErrorTitle, onEndpointErrorMessage);
									}
								},
							token).ConfigureAwait(false);
				}
				catch (TaskCanceledException exception) when (!token.IsCancellationRequested)
				{
					// The HttpClient's own timeout, not the caller's token, ended the last attempt.
					throw new TransferException(CoreStrings.HttpTimeoutExceptionMessage, exception, false);
				}
				catch (HttpRequestException exception)
				{
					bool fatal = IsFatal(exception);
					// The inner exception's message is preferred, because it usually holds the
					// network error itself.
					string message = string.Format(CultureInfo.CurrentCulture, CoreStrings.HttpNoStatusExceptionMessage, exception.InnerException?.Message ?? exception.Message);
					if (fatal)
					{
						// fatal is true only when the inner exception is a WebException, so this
						// cast matches the check in IsFatal.
						message += " " + GlobalSettings.Instance.FatalWebExceptionStatusCodeDetailedMessage(((WebException)exception.InnerException).Status);
					}

					throw new TransferException(message.Trim(), exception, fatal);
				}
			}
		}

		private static bool IsFatal(HttpRequestException exception)
		{
			// An HttpRequestException without a WebException inside, or with a status not in the
			// list, counts as transient and is retried.
			return exception.InnerException is WebException web && GlobalSettings.Instance.FatalWebExceptionStatusCodes.Contains(web.Status);
		}

		private TransferException CreateStatusCodeException(
			HttpStatusCode statusCode,
			Uri requestUri,
			string body,
			Func<HttpStatusCode, string> onEndpointErrorTitle,
			Func<HttpStatusCode, string> onEndpointErrorMessage)
		{
			// For example, a status code in the fatal list fails on the first attempt, while a 503
			// that is not listed is retried.
			bool fatal = GlobalSettings.Instance.FatalHttpStatusCodes.Contains(statusCode);
			// A 404 response, for example, is written as "404 (NotFound)" in the message.
			string message = onEndpointErrorMessage(statusCode) + " "
				+ string.Format(CultureInfo.CurrentCulture, CoreStrings.WebExceptionMessage, $"{(int)statusCode} ({statusCode})", requestUri);
			if (fatal)
			{
				message += " " + GlobalSettings.Instance.FatalHttpStatusCodeDetailedMessage(statusCode);
			}

			// A warning is logged for every failed attempt before the retry decision, so one
			// retried request can log several warnings.
			this.log.LogWarning(
				"The HTTP request to {Title} failed with status code {StatusCode}: {Body}",
				onEndpointErrorTitle(statusCode),
				(int)statusCode,
				body);
			// Trim removes the leading space that is left when the endpoint's error message is
			// empty.
			return new TransferException(message.Trim(), fatal);
		}

		private HttpClient CreateHttpClient()
		{
			// The handler sends the network credential for hosts that ask for it (integrated security);
			// basic authentication goes in the header the credential builds.
			var handler = new HttpClientHandler { Credentials = this.connectionInfo.Credential?.CreateCredentials() };
			var client = new HttpClient(handler, true)
			{
				BaseAddress = this.connectionInfo.Host,
				Timeout = TimeSpan.FromSeconds(this.timeoutSeconds > 0 ? this.timeoutSeconds : ClientConfiguration.DefaultHttpTimeoutSeconds)
			};
			client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));
			client.DefaultRequestHeaders.Add("X-CSRF-Header", string.Empty);
			string authenticationHeader = this.connectionInfo.Credential?.GetAuthenticationHeader();
			if (!string.IsNullOrEmpty(authenticationHeader))
			{
				// TryAddWithoutValidation adds the whole header value as it is, without parsing
				// it. When the credential gives no header, only the handler's network credentials
				// are sent.
				client.DefaultRequestHeaders.TryAddWithoutValidation("Authorization", authenticationHeader);
			}

			return client;
		}
	}
}
