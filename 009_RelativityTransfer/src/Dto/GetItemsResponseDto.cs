/*
 * Returns the found items plus the base state and error fields.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    public class GetItemsResponseDto : FileShareResponseBaseDto
    {
        public FileShareItem[] Items { get; set; }
    }
}
