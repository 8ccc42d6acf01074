/*
 * Answers an existence check with a flag plus the base state and error.
 */
namespace Relativity.Transfer.Dto
{
    public class ItemExistsResponseDto : FileShareResponseBaseDto
    {
        public bool Exist { get; set; }
    }
}
