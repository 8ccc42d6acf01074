using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration.Interfaces
{
	/// <summary>
	/// A directory node that records whether the enumeration found it empty.
	/// </summary>
	public interface IExtendedDirectory : IDirectory
	{
		/// <summary>
		/// Gets a value indicating whether the directory holds nothing.
		/// </summary>
		bool IsEmpty { get; }
	}
}
