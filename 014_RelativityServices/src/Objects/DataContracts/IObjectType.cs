namespace Relativity.Services.Objects.DataContracts
{
    /// <summary>
    /// Marks an object type or a reference to one; IObjectTypeExtensions reads its guid through
    /// IHasGuid or IHasGuids.
    /// </summary>
    public interface IObjectType : IHasIdentifyingInformation
    {
    }
}
