/*
 * Internal contract for a read-write Type held as a DisplayableObjectIdentifier.
 */
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveType
    {
        DisplayableObjectIdentifier Type { get; set; }
    }
}
