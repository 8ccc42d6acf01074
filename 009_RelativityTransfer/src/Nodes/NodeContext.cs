namespace Relativity.DataTransfer.Nodes
{
	/// <summary>
	/// The file system a tree of nodes belongs to; nodes from different contexts have no relative path between them.
	/// </summary>
	public sealed class NodeContext
	{
		/// <summary>
		/// The local file system of this machine, the context of every tree the enumeration builds.
		/// </summary>
		public static readonly NodeContext Local = new NodeContext();
	}
}
