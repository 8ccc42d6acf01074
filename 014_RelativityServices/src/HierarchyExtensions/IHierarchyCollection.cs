using System.Collections.Generic;

namespace Relativity.Services.HierarchyExtensions
{
	/// <summary>This extends IReadOnlyList<T> and Memoizes the flattened results for expensive
	/// reflection methods.</summary>
	/// <typeparam name="T">The node payload of the hierarchy</typeparam>
	public interface IHierarchyCollection<T> : IReadOnlyList<HierarchyNode<T>>
	{
		/// <summary>Retrieves a Read only flattened list of the child nodes.</summary>
		/// <returns>A Read Only list of nodes containing the hierarchy</returns>
		IReadOnlyList<HierarchyNode<T>> GetFlatChildren();
		/// <summary>Retrieves all the nodes in the read-only list.</summary>
		/// <returns>A list of all the elements in the read-only list.</returns>
		IReadOnlyList<T> GetAllItems();
	}
}
