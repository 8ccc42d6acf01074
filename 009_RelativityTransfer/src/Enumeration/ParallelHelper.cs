/*
 * Builds the enumeration's ParallelOptions from the caller's token and a degree of parallelism
 * capped at eight. Example: 4 processors give 4, 16 give 8.
 */
namespace Relativity.Transfer.Enumeration
{
	using System;
	using System.Collections.Concurrent;
	using System.Threading;
	using System.Threading.Tasks;
	using Relativity.DataTransfer.Nodes;

	internal class ParallelHelper
	{
		public static ParallelOptions CreateDefaultOptions(CancellationToken token)
		{
			const int maxConcurrency = 8;

			return new ParallelOptions()
			{
				CancellationToken = token,
				MaxDegreeOfParallelism = Math.Min(Environment.ProcessorCount, maxConcurrency)
			};
		}
	}
}
