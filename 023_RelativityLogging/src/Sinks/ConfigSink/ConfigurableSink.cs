/*
 * Routes each Serilog log event to the sinks of the first rule in a SerilogLogConfiguration that
 * accepts it, and disposes those sinks when the app domain unloads, the process exits or a
 * terminating unhandled exception occurs. The constructor subscribes to those three AppDomain
 * events. DisposeSinks unsubscribes, disposes every sink on its own thread-pool task, and waits
 * for them under a caller token or a ten-second timeout.
 */
namespace Relativity.Logging.Sinks.ConfigSink
{
    using System;
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;
    using Configuration.Serilog;
    using Tools;
    using Serilog.Core;
    using Serilog.Events;

    /// <summary>
    /// Emit log event to multiple configured sinks.
    /// </summary>
    internal class ConfigurableSink : ILogEventSink
    {
        /// <summary>
        /// Wait limit used by DisposeSinksInternal when no cancellation token was supplied.
        /// </summary>
        private const int DISPOSE_TIME_OUT_IN_SECONDS = 10;

        private readonly SerilogLogConfiguration _config;
        private readonly CancellationToken _cancellationToken;
        /// <summary>
        /// Set only after every sink's dispose task has finished within the wait; it makes later
        /// DisposeSinks calls return at once.
        /// </summary>
        private bool _disposedValue;

        /// <summary>
        /// Initializes a new instance of the <see cref="ConfigurableSink"/> class.
        /// </summary>
        /// <param name="config">Serilog configuration.</param>
        /// <param name="cancellationToken">Cancellation token to abort the sink flushing during dispose.</param>
        public ConfigurableSink(SerilogLogConfiguration config, CancellationToken cancellationToken = default(CancellationToken))
        {
            this._config = config;
            this._disposedValue = false;

            this._cancellationToken = cancellationToken;

            AppDomain.CurrentDomain.DomainUnload += this.OnAppDomainUnloading;
            AppDomain.CurrentDomain.ProcessExit += this.OnAppDomainUnloading;
            AppDomain.CurrentDomain.UnhandledException += this.OnAppDomainUnloading;
        }

        /// <inheritdoc />
        public void Emit(LogEvent logEvent)
        {
            // Only the first rule whose ValidateRule accepts the event is used. Every path inside
            // ends the loop, so later rules are never consulted for that event.
            foreach (var rule in this._config.Rules)
            {
                if (rule.ValidateRule(logEvent))
                {
                    // An event below the matching rule's level is dropped, not passed on to later
                    // rules. For example, with a Warning rule, an Information event that rule
                    // accepts goes nowhere.
                    if (logEvent.Level < rule.LoggingLevel)
                    {
                        break;
                    }

                    foreach (var sink in rule.SinkList)
                    {
                        sink.Emit(logEvent);
                    }

                    break;
                }
            }
        }

        /// <summary>
        /// DomainUnload and ProcessExit pass plain EventArgs, so the cast yields null and the sinks
        /// are disposed. UnhandledException disposes only when the runtime is terminating.
        /// </summary>
        private void OnAppDomainUnloading(object sender, EventArgs args)
        {
            var eventArg = args as UnhandledExceptionEventArgs;
            if (eventArg == null || eventArg.IsTerminating)
            {
                this.DisposeSinks(this._cancellationToken);
            }
        }

        /// <summary>
        /// Dispose logger sinks. This is terminal call on ALL sinks.
        /// </summary>
        /// <param name="cancellationToken">Cancellation token to abort the waiting.</param>
        public void DisposeSinks(CancellationToken cancellationToken = default(CancellationToken))
        {
            if (this._disposedValue)
            {
                return; // already disposed, prevents invoke the event multiple times
            }

            // Detaching the handlers means later unload, exit or exception events no longer call
            // back into this instance.
            AppDomain.CurrentDomain.DomainUnload -= this.OnAppDomainUnloading;
            AppDomain.CurrentDomain.ProcessExit -= this.OnAppDomainUnloading;
            AppDomain.CurrentDomain.UnhandledException -= this.OnAppDomainUnloading;

            try
            {
                this.DisposeSinksInternal(cancellationToken);
            }
            catch (Exception e)
            {
                // Task.WaitAll throws OperationCanceledException when the token is cancelled,
                // including the ten-second timeout, before every dispose task completes.
                if (e is OperationCanceledException)
                {
                    InternalLogger.Write("Task Timeout: Failed to flush all sinks. " + e.Message);
                }
                else
                {
                    InternalLogger.Write("Failed to flush all sinks. " + e.Message);
                }
            }
        }

        private void DisposeSinksInternal(CancellationToken cancellationToken)
        {
            var rules = this._config.Rules;
            var tasks = new List<Task>();

            foreach (var rule in rules)
            {
                foreach (var sink in rule.SinkList)
                {
                    // Each sink is disposed on its own task, so one slow sink does not hold up the
                    // others. Sinks that are not IDisposable are skipped.
                    tasks.Add(Task.Run(() =>
                    {
                        var disposable = sink as IDisposable;
                        disposable?.Dispose();
                    }));
                }
            }

            // A default token means the caller gave none, so a ten-second timeout token is used.
            // Tasks still running when the wait ends keep running in the background.
            CancellationToken localCancelToken = cancellationToken == default(CancellationToken)
                                                    ? new CancellationTokenSource(TimeSpan.FromSeconds(DISPOSE_TIME_OUT_IN_SECONDS)).Token
                                                    : cancellationToken;

            Task.WaitAll(tasks.ToArray(), localCancelToken);

            this._disposedValue = true;
        }
    }
}
