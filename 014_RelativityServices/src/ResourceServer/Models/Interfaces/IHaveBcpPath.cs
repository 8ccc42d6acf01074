/*
 * Internal contract for models carrying a read-write string BcpPath.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveBcpPath
    {
        string BcpPath { get; set; }
    }
}
