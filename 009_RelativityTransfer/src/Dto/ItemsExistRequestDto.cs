/*
 * Asks about several paths on one file share in a single request.
 */
namespace Relativity.Transfer.Dto
{
    public class ItemsExistRequestDto
    {
        public int FileshareId { get; set; }

        public string[] Paths { get; set; }
    }
}
