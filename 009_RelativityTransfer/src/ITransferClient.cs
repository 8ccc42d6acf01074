namespace Relativity.Transfer
{
	using System;
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Defines a high speed data transfer client.
	/// </summary>
	public interface ITransferClient : IDisposable
	{
		/// <summary>
		/// Gets the well-known representation of the client type.
		/// </summary>
		WellKnownTransferClient Client { get; }

		/// <summary>
		/// Gets the connection information for the client.
		/// </summary>
		RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets the client configuration described by a collection of parameters.
		/// </summary>
		ClientConfiguration Configuration { get; }

		/// <summary>
		/// Gets the human-readable name of the client.
		/// </summary>
		string DisplayName { get; }

		/// <summary>
		/// Gets the unique identifier of the client.
		/// </summary>
		Guid Id { get; }

		/// <summary>
		/// Gets the static name of this instance of a client.
		/// </summary>
		string Name { get; }

		/// <summary>
		/// Performs a connectivity check with all required resources for this client using
		/// the <paramref name="context"/> group of settings.
		/// </summary>
		/// <param name="context">
		/// The options used on a diagnostics run.
		/// </param>
		/// <returns>
		/// An awaitable task with <see cref="IConnectionCheckResult"/>.
		/// </returns>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="context"/> is <c>null</c>.
		/// </exception>
		Task<IConnectionCheckResult> ConnectionCheckAsync(DiagnosticsContext context);

		/// <summary>
		/// Performs a connectivity check with all required resources for this client using
		/// the <paramref name="context"/> group of settings.
		/// </summary>
		/// <param name="context">
		/// The options used on a diagnostics run.
		/// </param>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// An awaitable task with <see cref="IConnectionCheckResult"/>.
		/// </returns>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="context"/> is <c>null</c>.
		/// </exception>
		Task<IConnectionCheckResult> ConnectionCheckAsync(DiagnosticsContext context, CancellationToken token);

		/// <summary>
		/// Creates a new job using the selected transfer client.
		/// </summary>
		/// <param name="request">
		/// The transfer request object that describes what needs to be transferred.
		/// </param>
		/// <returns>
		/// An awaitable task with <see cref="ITransferJob"/>.
		/// </returns>
		/// <exception cref="ConnectionException">
		/// Thrown when there is a communication issue with the backing transfer client.
		/// </exception>
		/// <exception cref="ArgumentNullException">
		/// Request is <c>null</c>.
		/// </exception>
		/// <exception cref="ConfigurationInvalidException">
		/// Given configuration is not valid.
		/// </exception>
		Task<ITransferJob> CreateJobAsync(ITransferRequest request);

		/// <summary>
		/// Creates a new job using the selected transfer client.
		/// </summary>
		/// <param name="request">
		/// The transfer request object that describes what needs to be transferred.
		/// </param>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// An awaitable task with <see cref="ITransferJob"/>.
		/// </returns>
		/// <exception cref="ConnectionException">
		/// Thrown when there is a communication issue with the backing transfer client.
		/// </exception>
		/// <exception cref="ArgumentNullException">
		/// Request is <c>null</c>.
		/// </exception>
		/// <exception cref="ConfigurationInvalidException">
		/// Given configuration is not valid.
		/// </exception>
		Task<ITransferJob> CreateJobAsync(ITransferRequest request, CancellationToken token);

		/// <summary>
		/// Creates a new file enumerator.
		/// </summary>
		/// <param name="local">
		/// Determines whether to create a local (file system) enumerator. Local enumerator uses
		/// System.IO API for file system enumeration while remote enumerator is using file service
		/// tied up with the given transfer client.
		/// </param>
		/// <returns>
		/// The path enumerator.
		/// </returns>
		/// <exception cref="ConnectionException">
		/// Thrown when there is a communication issue with the backing transfer client.
		/// </exception>
		/// <exception cref="ConfigurationInvalidException">
		/// Given configuration is not valid.
		/// </exception>
		/// <exception cref="ArgumentException">
		/// Given configuration is not valid.
		/// </exception>
		[Obsolete("This enumeration support will be removed in next release. In order to perform file enumeration use EnumerationBuilder and IEnumerationOrchestrator")]
		IPathEnumerator CreatePathEnumerator(bool local);

		/// <summary>
		/// Creates a serializer that writes batches for the given direction under the given batch
		/// directory.
		/// </summary>
		IBatchSerializer CreateBatchSerializer(string batchDirectory, TransferDirection direction, PathEnumeratorContext context);

		/// <summary>
		/// Gets the workspace for this client's connection.
		/// </summary>
		Task<Workspace> GetWorkspaceAsync();

		/// <summary>
		/// Gets the workspace for this client's connection and observes the token while waiting.
		/// </summary>
		Task<Workspace> GetWorkspaceAsync(CancellationToken token);

		/// <summary>
		/// Gets the workspace with the given artifact identifier and observes the token while
		/// waiting.
		/// </summary>
		Task<Workspace> GetWorkspaceAsync(int workspaceArtifactId, CancellationToken token);

		/// <summary>
		/// Creates and executes a new transfer job to be transfered by the selected transfer driver.
		/// Runs synchronously to the end of the transfer.
		/// </summary>
		/// <param name="request">
		/// The transfer request object that describes what needs to be transfered.
		/// </param>
		/// <returns>
		/// The transfer result with information about the transfer.
		/// </returns>
		/// <exception cref="ConnectionException">
		/// Thrown when there is a communication issue with the backing transfer client.
		/// </exception>
		/// <exception cref="ArgumentNullException">
		/// Request is <c>null</c>.
		/// </exception>
		/// <exception cref="ConfigurationInvalidException">
		/// Given configuration is not valid.
		/// </exception>
		Task<ITransferResult> TransferAsync(ITransferRequest request);

		/// <summary>
		/// Creates and executes a new transfer job to be transfered by the selected transfer driver.
		/// Runs synchronously to the end of the transfer.
		/// </summary>
		/// <param name="request">
		/// The transfer request object that describes what needs to be transfered.
		/// </param>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// The transfer result with information about the transfer.
		/// </returns>
		/// <exception cref="ConnectionException">
		/// Thrown when there is a communication issue with the backing transfer client.
		/// </exception>
		/// <exception cref="ArgumentNullException">
		/// Request is <c>null</c>.
		/// </exception>
		/// <exception cref="ConfigurationInvalidException">
		/// Given configuration is not valid.
		/// </exception>
		Task<ITransferResult> TransferAsync(ITransferRequest request, CancellationToken token);

		/// <summary>
		/// Performs a full support check to verify if the client can be supported.
		/// The result object returns detailed information about the verification result.
		/// </summary>
		/// <returns>
		/// The support check result.
		/// </returns>
		Task<ISupportCheckResult> SupportCheckAsync();

		/// <summary>
		/// Performs a full support check to verify if the client can be supported.
		/// The result object returns detailed information about the verification result.
		/// </summary>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// The support check result.
		/// </returns>
		Task<ISupportCheckResult> SupportCheckAsync(CancellationToken token);
	}
}
