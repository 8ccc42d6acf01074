/*
 * Two sort directions, implicitly numbered Ascending 0 and Descending 1.
 */
namespace Relativity.Services.Objects.DataContracts
{
	public enum SortEnum
    {
		Ascending,

		Descending
	}
}
