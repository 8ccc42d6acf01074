namespace Relativity.DataTransfer.Nodes
{
	/// <summary>
	/// A drive (the root of a file system) node.
	/// </summary>
	public interface IDrive : INode
	{
	}
}
