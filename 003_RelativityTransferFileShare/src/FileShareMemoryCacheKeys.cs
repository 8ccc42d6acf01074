/*
 * Builds the memory cache key for a workspace's file share connection from a fixed id, the
 * workspace id and the host, upper-cased. Each workspace on each host therefore gets one entry,
 * whatever the letter case.
 */
using System;

namespace Relativity.Transfer.FileShare
{
	internal static class FileShareMemoryCacheKeys
	{
		private const string FileShareConnectionInfoCacheId = "6E855C12-14BB-479B-84C8-62CC1BC460C7";

		public static string CreateFileShareConnectionInfoKey([NotNull] RelativityConnectionInfo connectionInfo)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException("connectionInfo");
			}

			if (connectionInfo.Host == null)
			{
				throw new ArgumentException(Transfer.Resources.CoreStrings.RelativityConnectionHostArgumentExceptionMessage, "connectionInfo");
			}

			return $"{FileShareMemoryCacheKeys.FileShareConnectionInfoCacheId}.{connectionInfo.WorkspaceId}.{connectionInfo.Host}".ToUpperInvariant();
		}
	}
}
