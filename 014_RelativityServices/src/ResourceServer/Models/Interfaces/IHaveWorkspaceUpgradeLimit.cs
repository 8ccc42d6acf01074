/*
 * Internal contract for models carrying a read-write integer WorkspaceUpgradeLimit.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveWorkspaceUpgradeLimit
    {
        int WorkspaceUpgradeLimit { get; set; }
    }
}
