/*
 * Returns one looked-up item along with the base state and error fields.
 */
namespace Relativity.Transfer.Dto
{
    public class GetItemResponseDto : FileShareResponseBaseDto
    {
        public FileShareItem Item { get; set; }
    }
}
