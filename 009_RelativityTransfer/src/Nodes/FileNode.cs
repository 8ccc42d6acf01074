namespace Relativity.DataTransfer.Nodes
{
	using System;

	/// <summary>
	/// A file in a tree of nodes.
	/// </summary>
	public class FileNode : NodeBase, IFile
	{
		public FileNode(string name, INode parentNode, DateTime modified, long size)
			: base(name, parentNode)
		{
			this.Modified = modified;
			this.Size = size;
		}

		/// <inheritdoc />
		public DateTime Modified { get; }

		/// <inheritdoc />
		public long Size { get; }
	}
}
