namespace Relativity.DataTransfer.Nodes
{
	using System;

	/// <summary>
	/// A file node.
	/// </summary>
	public interface IFile : INode
	{
		/// <summary>
		/// Gets the time the file was last written.
		/// </summary>
		DateTime Modified { get; }

		/// <summary>
		/// Gets the file's length in bytes.
		/// </summary>
		long Size { get; }
	}
}
