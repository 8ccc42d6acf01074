/*
 * Internal contract for a Status held as a plain ObjectIdentifier, not the displayable form.
 */
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveStatus
    {
        ObjectIdentifier Status { get; set; }
    }
}
