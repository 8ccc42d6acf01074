/*
 * Declares asynchronous APM metric submissions for whole transfer results, plain counts, and timer
 * values given in milliseconds.
 */
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer
{
    public interface IApmMetricsService
    {
        Task SubmitTransferResultMetricsAsync(ITransferResult result, CancellationToken token);

        Task SubmitCountAsync(ApmMetric metric, long count);

        Task SubmitTimerAsync(ApmMetric metric, double milliseconds);
    }
}
