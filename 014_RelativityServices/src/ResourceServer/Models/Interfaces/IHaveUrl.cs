/*
 * Internal contract for models carrying a read-write string Url.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveUrl
    {
        string Url { get; set; }
    }
}
