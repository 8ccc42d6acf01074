/*
 * Adds a read-write integer ViewFieldID to the identifying-information contract.
 */
namespace Relativity.Services.Objects.DataContracts
{
    public interface IHasViewFieldID : IHasIdentifyingInformation
    {
        int ViewFieldID
        {
            get;
            set;
        }
    }
}
