/*
 * Wraps another enumerator provider so that every node passing through updates running totals of
 * files, bytes and directories. After each node a new EnumerationStatistic snapshot is reported.
 * The counters are instance fields that are never reset, so a second GetEnumerator call continues
 * from the earlier totals.
 */
using System.Collections.Generic;
using System.Threading;
using Relativity.Transfer.Enumeration.Interfaces;
using Relativity.Transfer.Enumeration.Operators;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration
{
	internal class EnumerationWithStatistics : IEnumeratorProvider
	{
		private readonly IEnumerationHandler<EnumerationStatistic> _statisticsHandler;
		private readonly IEnumeratorProvider _enumeratorProvider;
		private long _totalFiles;
		private long _totalBytes;
		private long _totalEmptyDirectories;

		public EnumerationWithStatistics(IEnumeratorProvider enumeratorProvider, IEnumerationHandler<EnumerationStatistic> statisticsHandler)
		{
			_enumeratorProvider = enumeratorProvider;
			_statisticsHandler = statisticsHandler;
		}

		public IEnumerator<INode> GetEnumerator(IEnumerable<INode> nodes, CancellationToken token)
		{
			return _enumeratorProvider
				.GetEnumerator(nodes, token)
				.OnNext(node =>
				{
					switch (node)
					{
						case IFile file:
							_totalFiles++;
							_totalBytes += file.Size;
							break;
						// Every directory node is counted as an empty directory, whatever it
						// holds.
						case IDirectory _:
							_totalEmptyDirectories++;
							break;
					}
					// Example: after a 10-byte file and a 5-byte file, the report carries 2 files
					// and 15 bytes.
					_statisticsHandler.Report(new EnumerationStatistic(_totalFiles, _totalBytes, _totalEmptyDirectories));
				}, token);
		}
	}
}
