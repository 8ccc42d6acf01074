/*
 * Internal FileAccessCredentials contract that wraps a plain ObjectIdentifier in Securable,
 * alongside the displayable form in IHaveDisplayableFileAccessCredentials.
 */
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveFileAccessCredentials
    {
        Securable<ObjectIdentifier> FileAccessCredentials { get; set; }
    }
}
