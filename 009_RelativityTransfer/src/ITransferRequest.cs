using System;
using System.Collections.Generic;

namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a transfer request object that is used to initiate a transfer job.
	/// </summary>
	public interface ITransferRequest
	{
		/// <summary>
		/// Gets or sets the application identifier.
		/// </summary>
		string Application { get; set; }

		/// <summary>
		/// Gets the current batch number.
		/// </summary>
		int BatchNumber { get; }

		/// <summary>
		/// Gets or sets the client provided id to track the transfer.
		/// </summary>
		Guid? ClientRequestId { get; set; }

		/// <summary>
		/// Gets or sets the context of the transfer like it is known in application context.
		/// Used in logging and monitoring.
		/// </summary>
		TransferContext Context { get; set; }

		/// <summary>
		/// Gets or sets transfer direction for the request object.
		/// </summary>
		TransferDirection Direction { get; set; }

		/// <summary>
		/// Gets or sets the id of the Job this request is apart of.
		/// </summary>
		Guid? JobId { get; set; }

		/// <summary>
		/// Gets or sets the client provided name to track the transfer.
		/// </summary>
		string Name { get; set; }

		/// <summary>
		/// Gets the collection of transfer paths to transfer.
		/// </summary>
		IReadOnlyList<TransferPath> Paths { get; }

		/// <summary>
		/// Gets or sets a value controlling whether remote paths should be in UNC format (<c>\\server\path\to\resource</c>).
		/// </summary>
		bool RemotePathsInUncFormat { get; set; }

		/// <summary>
		/// Gets or sets the retry strategy control for transfer request operation.
		/// </summary>
		IRetryStrategy RetryStrategy { get; set; }

		/// <summary>
		/// Gets or sets the source path resolver used to translate remote paths.
		/// </summary>
		IRemotePathResolver SourcePathResolver { get; set; }

		/// <summary>
		/// Gets or sets a property that defines whether the transfer should submit APM data to Relativity.
		/// </summary>
		bool SubmitApmMetrics { get; set; }

		/// <summary>
		/// Gets or sets custom tag object to be used at client's discretion.
		/// </summary>
		/// <remarks>This tag object is not used within SDK.</remarks>
		object Tag { get; set; }

		/// <summary>
		/// Gets or sets the target path where the source should be transferred.
		/// </summary>
		string TargetPath { get; set; }

		/// <summary>
		/// Gets or sets the target path resolver used to translate remote paths.
		/// </summary>
		IRemotePathResolver TargetPathResolver { get; set; }

		/// <summary>
		/// Gets the total count of batches that this request will contain.
		/// </summary>
		int TotalBatchCount { get; }

		/// <summary>
		/// Adds a single transfer path to the request collection of transfer paths.
		/// </summary>
		/// <param name="path">
		/// The transfer path to be added.
		/// </param>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="path"/> is <c>null</c>.
		/// </exception>
		void AddPath(TransferPath path);

		/// <summary>
		/// Adds a batch of transfer paths to the request collection of transfer paths.
		/// </summary>
		/// <param name="batch">
		/// The batch instance.
		/// </param>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="batch"/> is <c>null</c>.
		/// </exception>
		/// <remarks>
		/// This method is used when the <paramref name="batch"/> instance is containing previously
		/// serialized transfer paths for a single batch of a bigger (streamed) data set.
		/// </remarks>
		void AddPaths(SerializedBatch batch);

		/// <summary>
		/// Adds a collection of transfer paths to the request collection of transfer paths.
		/// </summary>
		/// <param name="paths">
		/// The transfer paths be added.
		/// </param>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="paths"/> is <c>null</c>.
		/// </exception>
		void AddPaths(IEnumerable<TransferPath> paths);

		/// <summary>
		/// Clears this transfer request to its original state.
		/// </summary>
		void Clear();

		/// <summary>
		/// Clears the paths collection of this transfer request.
		/// </summary>
		void ClearPaths();
	}
}
