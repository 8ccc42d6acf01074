/*
 * Contract for REST calls that deserialize responses and retry failures using Polly, whose Context
 * is passed to each retry callback.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Net;
	using System.Threading;
	using System.Threading.Tasks;

	using Polly;

	internal interface IRestClient
	{
		/// <summary>
		/// For each retry, sleepDurationProvider maps the retry attempt number to a wait time, and
		/// onRetry receives the exception, that delay and the Polly context. Both endpoint error
		/// callbacks build text from the failing HTTP status code. The class, new() constraint on T
		/// requires a parameterless reference type for the result.
		/// </summary>
		Task<T> RequestDeleteAsync<T>(
			string endpoint,
			Func<int, TimeSpan> sleepDurationProvider,
			Action<Exception, TimeSpan, Context> onRetry,
			Func<HttpStatusCode, string> onEndpointErrorTitle,
			Func<HttpStatusCode, string> onEndpointErrorMessage,
			CancellationToken token)
			where T : class, new();

		Task<T> RequestGetAsync<T>(
			string endpoint,
			Func<int, TimeSpan> sleepDurationProvider,
			Action<Exception, TimeSpan, Context> onRetry,
			Func<HttpStatusCode, string> onEndpointErrorTitle,
			Func<HttpStatusCode, string> onEndpointErrorMessage,
			CancellationToken token)
			where T : class, new();

		Task<T> RequestPostAsync<T>(
			string endpoint,
			string content,
			Func<int, TimeSpan> sleepDurationProvider,
			Action<Exception, TimeSpan, Context> onRetry,
			Func<HttpStatusCode, string> onEndpointErrorTitle,
			Func<HttpStatusCode, string> onEndpointErrorMessage,
			CancellationToken token)
			where T : class, new();

		/// <summary>
		/// Unlike RequestPostAsync, this returns the raw response body as a string instead of a
		/// deserialized object.
		/// </summary>
		Task<string> RequestJsonPostAsync(
			string endpoint,
			string content,
			Func<int, TimeSpan> sleepDurationProvider,
			Action<Exception, TimeSpan, Context> onRetry,
			Func<HttpStatusCode, string> onEndpointErrorTitle,
			Func<HttpStatusCode, string> onEndpointErrorMessage,
			CancellationToken token);
	}
}
