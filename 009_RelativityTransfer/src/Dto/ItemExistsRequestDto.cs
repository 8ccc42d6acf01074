/*
 * Asks whether one path exists on the given file share.
 */
namespace Relativity.Transfer.Dto
{
    public class ItemExistsRequestDto
    {
        public int FileshareId { get; set; }

        public string Path { get; set; }
    }
}
