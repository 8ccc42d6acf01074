/*
 * Internal contract for models carrying a read-write string WindowsServiceStatus.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveWindowsServiceStatus
    {
        string WindowsServiceStatus { get; set; }
    }
}
