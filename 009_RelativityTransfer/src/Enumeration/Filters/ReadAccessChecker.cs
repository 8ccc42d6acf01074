using Relativity.DataTransfer.Nodes;
using Relativity.Transfer.Enumeration.Native;
using System;
using System.IO;

namespace Relativity.Transfer.Enumeration.Filters
{
	internal sealed class ReadAccessChecker : IDisposable
	{
		private NativeCreateFileResult _createResult;

		/// <summary>
		/// Checks whether current process granted with read access
		/// </summary>
		/// <param name="node">file or directory path node</param>
		/// <returns><see langword="true"/> if read access granted, otherwise <see langword="false"/></returns>
		public bool IsReadAccessGranted(INode node)
		{
			if (node is IDirectory)
			{
				return true;
			}

			_createResult = NativeMethodsFactory.Create().CreateFileW(node.AbsolutePath, FileAccess.Read, FileShare.Read, IntPtr.Zero, FileMode.Open, FileAttributes.Normal, IntPtr.Zero);
			return _createResult.ErrorCode != NativeConst.ERROR_ACCESS_DENIED;
		}

		public void Dispose()
		{
			_createResult?.Handle?.Dispose();
		}
	}
}
