/*
 * Internal contract for models carrying a read-write string FriendlyName.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveFriendlyName
    {
        string FriendlyName { get; set; }
    }
}
