/*
 * Exposes a read-write ObjectIdentificationCriteria and, unlike its sibling interfaces, does not
 * extend IHasIdentifyingInformation.
 */
namespace Relativity.Services.Objects.DataContracts
{
    public interface IHasObjectIdentificationCriteria
    {
        ObjectIdentificationCriteria ObjectIdentificationCriteria
        {
            get;
            set;
        }
    }
}
