namespace Relativity.DataTransfer.Nodes
{
	using System;

	/// <summary>
	/// A directory node.
	/// </summary>
	public interface IDirectory : INode
	{
		/// <summary>
		/// Gets the time the directory was last written.
		/// </summary>
		DateTime Modified { get; }
	}
}
