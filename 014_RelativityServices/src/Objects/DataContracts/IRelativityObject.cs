/*
 * Extends IHasArtifactID with an int-keyed FieldValuePair indexer and a matching existence check.
 */
namespace Relativity.Services.Objects.DataContracts
{
    public interface IRelativityObject : IHasArtifactID
    {
        FieldValuePair this[int artifactId] { get; }

        bool FieldValuePairExists(int artifactId);
    }
}
