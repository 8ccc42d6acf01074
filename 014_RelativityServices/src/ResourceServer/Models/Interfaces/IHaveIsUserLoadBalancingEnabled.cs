/*
 * Internal contract for models carrying a read-write boolean IsUserLoadBalancingEnabled.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveIsUserLoadBalancingEnabled
    {
        bool IsUserLoadBalancingEnabled { get; set; }
    }
}
