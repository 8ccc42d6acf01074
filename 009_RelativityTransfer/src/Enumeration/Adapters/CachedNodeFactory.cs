using System;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration.Adapters
{
	/// <summary>
	/// Creates the enumeration's nodes: cached files, and directories that record whether they were found empty.
	/// </summary>
	internal sealed class CachedNodeFactory : INodeFactory
	{
		public IFile CreateFile(string name, INode parent, DateTime modified, long size)
		{
			return new CachedFileNode(name, parent, modified, size);
		}

		public IDirectory CreateDirectory(string name, INode parent, DateTime modified, bool isEmpty)
		{
			return new ExtendedDirectoryNode(name, parent, modified, isEmpty);
		}

		public IDirectory CreateDirectory(IDirectory directory, bool isEmpty)
		{
			return new ExtendedDirectoryNode(directory.Name, directory.Parent, directory.Modified, isEmpty);
		}
	}
}
