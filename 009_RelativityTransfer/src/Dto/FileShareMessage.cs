/*
 * Wraps any request object so it serializes under a lowercase "request" key, set once at
 * construction.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class FileShareMessage<T>
    {
        internal FileShareMessage(T request)
        {
            Request = request;
        }

        [JsonProperty(PropertyName = "request")]
        public T Request { get; private set; }
    }
}
