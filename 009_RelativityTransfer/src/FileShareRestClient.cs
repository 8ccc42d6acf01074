/*
 * Serializes a file share message to JSON and posts it to the given endpoint. Each call uses a new
 * RestClient built from the base class's connection info, log, timeout and retry limit.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Threading;
	using System.Threading.Tasks;

	using Dto;

	using Polly;

	internal class FileShareRestClient : RestServiceBase, IFileShareRestClient
	{
		public FileShareRestClient(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
			: base(connectionInfo, configuration, log)
		{
		}

		/// <summary>
		/// Before retry n the client waits 2^n seconds, which gives 2, 4 and 8 seconds for the
		/// first three retries. Each retry is logged with its wait time.
		/// </summary>
		public async Task<TResult> RequestPostAsync<TResult, TRequest>(FileShareMessage<TRequest> message, string endpoint, CancellationToken token)
			where TResult : class, new()
		{
			var client = new RestClient(new HttpConnectionInfo(ConnectionInfo), Log, TimeoutSeconds, MaxRetryAttempts);
			string messageSerialized = SerializationHelper.SerializeToJson(message);
			return await client.RequestPostAsync<TResult>(endpoint, messageSerialized,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, timespan, context)
						=> Log.LogError(exception, "Retry - {Timespan} - Failed to send message \"{message}\" to Kepler service",
							new object[] { timespan, nameof(TRequest) }),
					(code) => nameof(TRequest),
					(code) => "Failed to send POST message to Kepler service", token)
				.ConfigureAwait(false);
		}
	}
}
