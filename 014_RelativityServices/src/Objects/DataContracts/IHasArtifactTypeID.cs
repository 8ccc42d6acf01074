/*
 * Adds a read-write integer ArtifactTypeID to the identifying-information contract.
 */
namespace Relativity.Services.Objects.DataContracts
{
    public interface IHasArtifactTypeID : IHasIdentifyingInformation
    {
        int ArtifactTypeID
        {
            get;
            set;
        }
    }
}
