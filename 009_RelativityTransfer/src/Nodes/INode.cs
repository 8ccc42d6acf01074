namespace Relativity.DataTransfer.Nodes
{
	/// <summary>
	/// A file system item (drive, directory or file) in a tree of nodes.
	/// </summary>
	public interface INode
	{
		/// <summary>
		/// Gets the item's own name.
		/// </summary>
		string Name { get; }

		/// <summary>
		/// Gets the item's full path, built from its parents' names.
		/// </summary>
		string AbsolutePath { get; }

		/// <summary>
		/// Gets the node holding this item, or <see langword="null"/> for the top of the tree.
		/// </summary>
		INode Parent { get; }

		/// <summary>
		/// Gets the file system the node belongs to; nodes of one tree share it.
		/// </summary>
		NodeContext Context { get; }
	}
}
