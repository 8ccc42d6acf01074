namespace Relativity.DataTransfer.Nodes
{
	using System;

	/// <summary>
	/// A directory in a tree of nodes.
	/// </summary>
	public class DirectoryNode : NodeBase, IDirectory
	{
		public DirectoryNode(string name, INode parentNode, DateTime modified)
			: base(name, parentNode)
		{
			this.Modified = modified;
		}

		/// <inheritdoc />
		public DateTime Modified { get; }
	}
}
