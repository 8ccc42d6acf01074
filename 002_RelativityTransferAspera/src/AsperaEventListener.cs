/*
 * Decouples Aspera file session callbacks from their processing: each callback is only queued, and
 * a background task started in the constructor dequeues events one at a time and passes them to
 * the event handler. Handler failures are kept rather than thrown on that task. StopListening
 * clears the listen flag, waits for the queue to drain, then rethrows the first failure.
 */
using System;
using System.Collections.Concurrent;
using System.Threading;
using System.Threading.Tasks;
using Aspera.Transfer;

namespace Relativity.Transfer.Aspera
{
    internal class AsperaEventListener : FileTransferListener, IDisposable
    {
        private readonly IAsperaEventHandler asperaEventHandler;
        private readonly Task eventHandlerTask;
        /// <summary>
        /// Shared between the thread that calls fileSessionEvent and the handler task; events are
        /// handled in arrival order.
        /// </summary>
        private readonly ConcurrentQueue<AsperaEvent> unhandledEvents = new ConcurrentQueue<AsperaEvent>();
        private bool shouldListen;
        private Exception handlerException;
        private int noEventsWaitTime = 100; // ms

        public AsperaEventListener(CancellationToken token, IAsperaEventHandler eventHandler)
        {
            this.shouldListen = true;
            this.eventHandlerTask = Task.Run(() => this.HandleEvents(token), token);
            this.asperaEventHandler = eventHandler;
        }

        private void HandleEvents(CancellationToken token)
        {
            // Loop the process until we are explicitly told there is nothing left to process, so that we are absolutely certain that we've handled all events.
            while (!token.IsCancellationRequested && this.shouldListen || this.unhandledEvents.Count > 0)
            {
                AsperaEvent e;
                if (this.unhandledEvents.TryDequeue(out e))
                {
                    try
                    {
                        this.asperaEventHandler.HandleEvent(e);
                    }
                    catch (Exception exception)
                    {
                        // The remaining events are still handled; StopListening throws the first failure.
                        this.handlerException = this.handlerException ?? exception;
                    }
                }
                else
                {
                    // While the queue is empty the loop polls it every noEventsWaitTime
                    // milliseconds, 100 by default.
                    Thread.Sleep(this.noEventsWaitTime);
                }
            }
        }

        public void fileSessionEvent(TransferEvent transferEvent, SessionStats sessionStats, FileStats fileStats)
        {
            // Only enqueues, so the caller never waits on the handler.
            this.unhandledEvents.Enqueue(new AsperaEvent(transferEvent, sessionStats, fileStats));
        }

        public void Dispose()
        {
            // Only ends listening; unlike StopListening it neither waits for the queue to drain
            // nor reports handler failures.
            this.shouldListen = false;
        }

        public void StopListening(TimeSpan timeout)
        {
            this.shouldListen = false;
            if (!this.eventHandlerTask.IsCompleted)
            {
                // If the timeout passes first, the method goes on while the task may still be
                // handling queued events.
                this.eventHandlerTask.Wait((int)timeout.TotalMilliseconds);
            }

            if (this.handlerException != null)
            {
                throw new AggregateException(this.handlerException);
            }
        }
    }
}
