namespace Relativity.DataTransfer.Nodes
{
	/// <summary>
	/// Tells the kind of a node.
	/// </summary>
	public static class NodeTypeExtensions
	{
		public static bool IsFile(this INode node)
		{
			return node is IFile;
		}

		public static bool IsDirectory(this INode node)
		{
			return node is IDirectory;
		}

		public static bool IsDrive(this INode node)
		{
			return node is IDrive;
		}
	}
}
