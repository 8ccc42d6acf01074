/*
 * Internal contract for models carrying a read-write string UncPath.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveUncPath
    {
        string UncPath { get; set; }
    }
}
