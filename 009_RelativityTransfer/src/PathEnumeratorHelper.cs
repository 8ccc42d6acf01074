/*
 * Computes a files-per-second search rate, returning zero when elapsed seconds are zero or
 * negative.
 */
namespace Relativity.Transfer
{
	internal static class PathEnumeratorHelper
	{
		internal static double CalculateSearchRateFps(long totalSearchedFiles, double totalSeconds)
		{
			return totalSeconds <= 0 ? 0 : totalSearchedFiles / totalSeconds;
		}
	}
}
