/*
 * Adds a read-write integer ArtifactID to the identifying-information contract.
 */
namespace Relativity.Services.Objects.DataContracts
{
    public interface IHasArtifactID: IHasIdentifyingInformation
    {
        int ArtifactID
        {
            get;
            set;
        }
    }
}
