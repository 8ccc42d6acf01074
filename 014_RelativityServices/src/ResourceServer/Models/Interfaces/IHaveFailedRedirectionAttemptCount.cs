/*
 * Internal contract for models carrying a read-write integer FailedRedirectionAttemptCount.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveFailedRedirectionAttemptCount
    {
        int FailedRedirectionAttemptCount { get; set; }
    }
}
