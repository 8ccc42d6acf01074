/*
 * Internal contract for models carrying a read-write integer CurrentUserCount.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveCurrentUserCount
    {
        int CurrentUserCount { get; set; }
    }
}
