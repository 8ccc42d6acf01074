namespace Relativity.Services.Objects.DataContracts
{
    /// <summary>
    /// Marks a reference that carries one or more of the ways an object can be identified
    /// (IHasArtifactID, IHasGuid, IHasGuids, IHasName, IHasViewFieldID, IHasArtifactTypeID).
    /// </summary>
    public interface IHasIdentifyingInformation
    {
    }
}
