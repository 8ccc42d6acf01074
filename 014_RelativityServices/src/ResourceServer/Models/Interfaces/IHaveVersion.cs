/*
 * Internal contract for a read-write Version that is kept as a string.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveVersion
    {
        string Version { get; set; }
    }
}
