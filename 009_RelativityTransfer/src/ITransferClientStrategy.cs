namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;

	/// <summary>
	/// Encapsulates the transfer client strategy.
	/// </summary>
	public interface ITransferClientStrategy
	{
		/// <summary>
		/// Gets a sorted (descending) collection of transfer client candidates.
		/// </summary>
		/// <param name="connectionInfo">
		/// The connection information used to describe the resulting <see cref="ITransferClient"/> instance.
		/// </param>
		/// <param name="availableClients">
		/// The available clients to be considered.
		/// </param>
		/// <returns>
		/// Collection of <see cref="ITransferClientMetadata"/> instances.
		/// </returns>
		/// <exception cref="ArgumentNullException">
		/// 	<paramref name="connectionInfo"/> is <c>null</c>.
		/// 	or
		/// 	<paramref name="availableClients"/> is <c>null</c>.
		/// </exception>
		IEnumerable<ITransferClientMetadata> GetSortedCandidates(RelativityConnectionInfo connectionInfo, IEnumerable<ITransferClientMetadata> availableClients);
	}
}
