using Relativity.DataTransfer.Nodes;
using Relativity.Transfer.Enumeration.Native;

namespace Relativity.Transfer.Enumeration.Filters
{
	/// <summary>
	/// Filters out the <see cref="INode"/> for which there is no read access.
	/// </summary>
	public class NoReadAccessFileNodeFilter : INodeFilter
	{
		/// <inheritdoc />
		public string Message => "You don't have read access to specified path";

		/// <inheritdoc />
		public bool IsMet(INode item)
		{
			using (var readAccessChecker = new ReadAccessChecker())
			{
				return !readAccessChecker.IsReadAccessGranted(item);
			}
		}
	}
}
