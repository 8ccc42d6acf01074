/*
 * Internal read-write string Name contract, separate from the public IHasName data contract.
 */
namespace Relativity.Services.ResourceServer.Models.Interfaces
{
    internal interface IHaveName
    {
        string Name { get; set; }
    }
}
