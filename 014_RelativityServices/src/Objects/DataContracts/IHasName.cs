/*
 * Adds a read-write string Name to the identifying-information contract.
 */
namespace Relativity.Services.Objects.DataContracts
{
    public interface IHasName : IHasIdentifyingInformation
    {
        string Name
        {
            get;
            set;
        }
    }
}
