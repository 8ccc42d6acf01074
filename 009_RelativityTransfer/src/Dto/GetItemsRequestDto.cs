/*
 * Requests several items on one file share, with directories and files listed separately.
 */
namespace Relativity.Transfer.Dto
{
    public class GetItemsRequestDto
    {
        public int FileshareId { get; set; }

        public string[] DirectoriesPaths { get; set; }

        public string[] FilesPaths { get; set; }
    }
}
