/*
 * Picks the listener handler for each kind of Aspera callback, passing every handler the same
 * request, job service, log and configuration.
 */
using Relativity.Transfer.Aspera.EventListeners;

namespace Relativity.Transfer.Aspera
{
	internal static class ListenerFactory
    {
        public static ListenerHandlerBase CreateTransferListener(ITransferRequest request, ITransferJobService jobService, ITransferLog log, AsperaClientConfiguration configuration)
        {
            // With ReportNotOverriddenFiles off, the plain transfer event handler is used;
            // otherwise NotOverriddenFileListener takes its place.
            if (!configuration.ReportNotOverriddenFiles)
            {
                return new ListenerHandlerTransferEvent(request, jobService, log, configuration);
            }

            return new NotOverriddenFileListener(request, jobService, log, configuration);
        }

        public static ListenerHandlerBase CreateSessionListener(ITransferRequest request, ITransferJobService jobService, ITransferLog log, AsperaClientConfiguration configuration)
        {
            // Unlike the transfer listener, this choice does not depend on any configuration
            // setting.
            return new ListenerHandlerSession(request, jobService, log, configuration);
        }

        public static ListenerHandlerBase CreateStatisticsListener(ITransferRequest request, ITransferJobService jobService, ITransferLog log, AsperaClientConfiguration configuration)
        {
            return new ListenerHandlerStatistics(request, jobService, log, configuration);
        }
    }
}
