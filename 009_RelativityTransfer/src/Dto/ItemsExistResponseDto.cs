/*
 * Answers a multi-path check with one flag, not one flag per path.
 */
namespace Relativity.Transfer.Dto
{
    public class ItemsExistResponseDto : FileShareResponseBaseDto
    {
        public bool Exist { get; set; }
    }
}
