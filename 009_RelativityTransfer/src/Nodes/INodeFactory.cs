namespace Relativity.DataTransfer.Nodes
{
	using System;

	/// <summary>
	/// Creates the nodes an enumeration finds.
	/// </summary>
	public interface INodeFactory
	{
		/// <summary>
		/// Creates a file node under <paramref name="parent"/>.
		/// </summary>
		IFile CreateFile(string name, INode parent, DateTime modified, long size);

		/// <summary>
		/// Creates a directory node under <paramref name="parent"/>.
		/// </summary>
		IDirectory CreateDirectory(string name, INode parent, DateTime modified, bool isEmpty);

		/// <summary>
		/// Creates a directory node for the same item as <paramref name="directory"/>.
		/// </summary>
		IDirectory CreateDirectory(IDirectory directory, bool isEmpty);
	}
}
