using System;
using System.Threading;
using Aspera.Transfer;

namespace Relativity.Transfer.Aspera
{
	/// <summary>
	/// Describes a listener that handle's Aspera's events.
	/// </summary>
	internal interface IAsperaEventHandler
	{
		/// <summary>
		/// Retrieves a <see cref="TransferStatus"/> from the handler.
		/// </summary>
		/// <returns><see cref="TransferStatus"/>.</returns>
		TransferStatus GetTransferStatus();

		/// <summary>
		/// Handles events raised by the Aspera transfer engine.
		/// </summary>
		/// <param name="asperaEvent">The event object.</param>
		/// <exception cref="NotSupportedException">Is thrown when event type is not supported.</exception>
		/// <exception cref="ArgumentNullException">Is thrown when event is null.</exception>
		void HandleEvent(AsperaEvent asperaEvent);

		/// <summary>
		/// Waits for a job to begin based on <paramref name="timeout"/> of first status event handled by <see cref="HandleEvent"/>.
		/// </summary>
		/// <param name="token">Cancellation token to interrupt waiting.</param>
		/// <param name="timeout">Amount of time to wait until throwing <see cref="TimeoutException"/>.</param>
		void WaitStartJob(CancellationToken token, TimeSpan timeout);

		/// <summary>
		/// Waits for a job to end based on <paramref name="timeout"/> of last status event handled by <see cref="HandleEvent"/>.
		/// </summary>
		/// <param name="token">Cancellation token to interrupt waiting.</param>
		/// <param name="timeout">Amount of time to wait until throwing <see cref="TimeoutException"/>.</param>
		void WaitStopJob(CancellationToken token, TimeSpan timeout);
	}
}
