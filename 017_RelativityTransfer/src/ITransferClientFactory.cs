using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer
{
	/// <summary>
	/// Defines an object that creates <see cref="ITransferClient" /> objects.
	/// </summary>
    public interface ITransferClientFactory
	{
		/// <summary>
		/// Create and return a <see cref="ITransferClient" /> based on the client configuration.
		/// </summary>
		/// <param name="configuration">
		/// The configuration settings that the new client will target.
		/// </param>
		ITransferClient CreateTransferClient(ClientConfiguration configuration);

		/// <summary>
		/// Get the matching <see cref="ITransferClient" /> based on the strength of the strategy.
		/// </summary>
		/// <param name="configuration">
		/// The configuration settings that the new client will target.
		/// </param>
		/// <param name="strategy">
		/// The strength of the client that is required.
		/// </param>
		Task<ITransferClient> CreateTransferClientAsync(ClientConfiguration configuration, ITransferClientStrategy strategy, CancellationToken token);
	}
}
