/*
 * Identifies one item by file share id and path.
 */
namespace Relativity.Transfer.Dto
{
    public class GetItemRequestDto
    {
        public int FileshareId { get; set; }

        public string Path { get; set; }
    }
}
