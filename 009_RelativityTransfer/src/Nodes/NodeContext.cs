namespace Relativity.DataTransfer.Nodes
{
	/// <summary>
	/// The file system a tree of nodes belongs to; nodes from different contexts have no relative path between them.
	/// </summary>
	public sealed class NodeContext
	{
		/// <summary>
		/// The local file system of this machine.
		/// </summary>
		public static readonly NodeContext Local = new NodeContext();
	}
}
