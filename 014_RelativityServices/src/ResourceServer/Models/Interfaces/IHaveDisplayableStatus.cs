/*
 * Internal contract for a read-write Status held as a DisplayableObjectIdentifier.
 */
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveDisplayableStatus
    {
        DisplayableObjectIdentifier Status { get; set; }
    }
}
