using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// A request that names a resource pool: { "resourcePool": pool }.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    internal class ResourcePoolRequestDto<T>
    {
        public ResourcePoolRequestDto(T resourcePool)
        {
            ResourcePool = resourcePool;
        }

        [JsonProperty(PropertyName = "resourcePool")]
        public T ResourcePool { get; set; }
    }
}
