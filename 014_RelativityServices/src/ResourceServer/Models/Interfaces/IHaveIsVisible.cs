/*
 * Internal contract for models carrying a read-write boolean IsVisible.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveIsVisible
    {
        bool IsVisible { get; set; }
    }
}
