using System;
using System.Collections.Generic;
using System.Threading;

namespace Relativity.Transfer
{
	/// <summary>
	/// The contract that defines a package library. Specific package implementations should implement this and be exposed as a MEF export.
	/// </summary>
	public interface IPackageLibrary : IDisposable
	{
		/// <summary>
		/// Called when a package item should be queued for transfer. The consumer of this package will handle the behavior from this point.
		/// </summary>
		event EventHandler<PackageQueuedEventArgs> QueuePackageFile;

		/// <summary>
		/// Gets the friendly name of this package.
		/// </summary>
		string DisplayName { get; }

		/// <summary>
		/// Gets the unique identity of this package.
		/// </summary>
		Guid Id { get; }

		/// <summary>
		/// Defines the package library type.
		/// </summary>
		WellKnownPackageLibrary PackageLibrary { get; }

		/// <summary>
		/// Gets the name of this package.
		/// </summary>
		string Name { get; }

		/// <summary>
		/// This method should package up all the files for the request.
		/// </summary>
		/// <param name="request">The transfer request object that defines the files to package up.</param>
		/// <param name="context">The additional context object that contains the package configuration settings.</param>
		/// <param name="token">The cancellation token to abort the operation.</param>
		IPackageResult PackageFiles(ITransferRequest request, PackageContext context, CancellationToken token);

		/// <summary>
		/// This method should package up the files defined by the batches for the provided request.
		/// </summary>
		/// <param name="request">The transfer request object that defines the files to package up.</param>
		/// <param name="batches">A collection of batches that should be packaged up.</param>
		/// <param name="context">The additional context object that contains the package configuration settings.</param>
		/// <param name="token">The cancellation token to abort the operation.</param>
		IPackageResult PackageFiles(ITransferRequest request, IEnumerable<SerializedBatch> batches, PackageContext context, CancellationToken token);
	}
}
