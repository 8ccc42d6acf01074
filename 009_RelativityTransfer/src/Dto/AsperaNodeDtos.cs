using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// The error block of an Aspera node API response; nothing reads its fields yet.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    internal class AsperaErrorDto
    {
    }

    /// <summary>
    /// The available space of one path in a node API space response; nothing reads its fields yet.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    internal class AvailableSpaceDto
    {
    }

    /// <summary>
    /// The request of the node API's files info call; nothing builds it yet.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    internal class FilesInfoRequestDto
    {
    }

    /// <summary>
    /// The response of the node API's files info call; nothing reads it yet.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    internal class FilesInfoResponseDto
    {
    }
}
