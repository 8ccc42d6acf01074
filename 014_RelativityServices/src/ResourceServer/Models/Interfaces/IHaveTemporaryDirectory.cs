/*
 * Internal contract for models carrying a read-write string TemporaryDirectory.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveTemporaryDirectory
    {
        string TemporaryDirectory { get; set; }
    }
}
