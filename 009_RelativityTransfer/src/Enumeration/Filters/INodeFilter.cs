using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration.Filters
{
	/// <summary>
	/// A filter of enumerated nodes: a node that meets it is left out and reported as an issue.
	/// </summary>
	public interface INodeFilter : IFilter<INode>
	{
	}
}
